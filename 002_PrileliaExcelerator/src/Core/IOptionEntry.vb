' Declares an options-entry step that receives the options configuration provider and reports its
' outcome as a Boolean.
#Region " Imports "

Imports Prilelia.Excelerator.Interfaces

#End Region ' Imports

Namespace Prilelia.Excelerator.Core
Public Interface IOptionEntry

#Region " Public Methods "

    Function EnterOptions(optionConfigurationProvider As IOptionsConfigurationProvider) As Boolean

#End Region ' Public Methods

End Interface
End Namespace
