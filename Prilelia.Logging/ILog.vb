''' <summary>
''' A named logger of the program's messages.
''' </summary>
Public Interface ILog
    Sub Trace(message As Object)
    Sub Debug(message As Object)
    Sub Debug(message As Object, exception As Exception)
    Sub Info(message As Object)
    Sub [Error](message As Object)
    Sub [Error](message As Object, exception As Exception)
End Interface
