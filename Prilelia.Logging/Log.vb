Imports log4net.Core

''' <summary>
''' Writes to the log4net logger of the given name, so the application's log4net settings decide
''' where each level goes.
''' </summary>
Public Class Log
    Implements ILog

    Private ReadOnly _logger As log4net.ILog

    Public Sub New(name As String)
        _logger = log4net.LogManager.GetLogger(GetType(Log).Assembly, name)
    End Sub

    Public Sub Trace(message As Object) Implements ILog.Trace
        _logger.Logger.Log(GetType(Log), Level.Trace, message, Nothing)
    End Sub

    Public Sub Debug(message As Object) Implements ILog.Debug
        _logger.Debug(message)
    End Sub

    Public Sub Debug(message As Object, exception As Exception) Implements ILog.Debug
        _logger.Debug(message, exception)
    End Sub

    Public Sub Info(message As Object) Implements ILog.Info
        _logger.Info(message)
    End Sub

    Public Sub [Error](message As Object) Implements ILog.Error
        _logger.Error(message)
    End Sub

    Public Sub [Error](message As Object, exception As Exception) Implements ILog.Error
        _logger.Error(message, exception)
    End Sub
End Class
