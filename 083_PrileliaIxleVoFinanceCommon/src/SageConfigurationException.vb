''' <summary>
''' A system key of the company holds a value the program cannot work with.
''' </summary>
Public Class SageConfigurationException
    Inherits ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
