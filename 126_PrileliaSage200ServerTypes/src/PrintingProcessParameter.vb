Imports Prilelia.DTO.Base

''' <summary>
''' Marked Serializable, so binary serialization also needs PrintObject to hold a serializable
''' value.
''' </summary>
<Serializable()>
Public Class PrintingProcessParameter

    ''' <summary>
    ''' Company Code
    ''' </summary>
    Public Property Company As String

    ''' <summary>
    ''' The module type of the print object
    ''' </summary>
    Public Property ModuleType As DTO.Base.ModuleTypeEnum

    ''' <summary>
    ''' Object to be printed
    ''' </summary>
    Public Property PrintObject As Object

    ''' <summary>
    '''  Name of the layout to be used
    ''' </summary>
    Public Property Layout As String

End Class
