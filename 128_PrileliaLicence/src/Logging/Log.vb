Imports Common.Logging
Imports Common.Logging.Factory

Namespace Global.Prilelia.Logging
''' <summary>
''' A logger of the program's own, by name ("Debug" and so on): it writes through the
''' Common.Logging logger of that name, as the application's logging configuration sets it up.
''' </summary>
Public Class Log
    Inherits AbstractLogger

    Private ReadOnly _log As ILog

    Public Sub New(name As String)
        _log = LogManager.GetLogger(name)
    End Sub

    Protected Overrides Sub WriteInternal(level As LogLevel, message As Object, exception As Exception)
        Select Case level
            Case LogLevel.Trace
                _log.Trace(message, exception)
            Case LogLevel.Debug
                _log.Debug(message, exception)
            Case LogLevel.Info
                _log.Info(message, exception)
            Case LogLevel.Warn
                _log.Warn(message, exception)
            Case LogLevel.Error
                _log.Error(message, exception)
            Case LogLevel.Fatal
                _log.Fatal(message, exception)
        End Select
    End Sub

    Public Overrides ReadOnly Property IsTraceEnabled As Boolean
        Get
            Return _log.IsTraceEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property IsDebugEnabled As Boolean
        Get
            Return _log.IsDebugEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property IsInfoEnabled As Boolean
        Get
            Return _log.IsInfoEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property IsWarnEnabled As Boolean
        Get
            Return _log.IsWarnEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property IsErrorEnabled As Boolean
        Get
            Return _log.IsErrorEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property IsFatalEnabled As Boolean
        Get
            Return _log.IsFatalEnabled
        End Get
    End Property
End Class
End Namespace
