' Writes a log message of any object type, optionally with an attached exception.
Namespace Interfaces
Public Interface ILogger
    Sub Write(message As Object)
    Sub Write(message As Object, exception As Exception)
End Interface
End Namespace
