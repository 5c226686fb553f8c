''' <summary>
''' Exception type thrown when a database connection call has been made without the details being set up.
''' </summary>
Public Class DatabaseSettingsNotSetException
    Inherits Exception

    ''' <summary>
    ''' The message is fixed, and no overload takes a message or an inner exception.
    ''' </summary>
    Public Sub New()
        MyBase.New("Database connection details not set")
    End Sub
End Class
