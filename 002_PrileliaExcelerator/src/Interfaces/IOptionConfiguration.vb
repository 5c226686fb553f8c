' Exposes the option definitions, the subset that can be amended, and a read and save pair over
' lists of OptionsListDTO, so a list from GetOptions has the shape SaveOptions takes.
Namespace Prilelia.Excelerator.Interfaces
Public Interface IOptionConfiguration

#Region " Public Properties "

    Property OptionDefinitionList As OptionDefinitionList

#End Region ' Public Properties

#Region " Public Methods "

    Function GetAmendableOptions() As OptionDefinitionList
    Function GetOptions() As List(Of OptionsListDTO)
    Sub SaveOptions(optionList As List(Of OptionsListDTO))

#End Region ' Public Methods

End Interface
End Namespace
