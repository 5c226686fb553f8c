' Abstract base for ILogger implementations that get Common.Logging loggers by name from
' LogManager. Subclasses must write both Write overloads, and they choose whether to use the name
' given at construction or a name passed per call.
Imports Common.Logging
Imports Common.Logging.Simple
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces

Namespace Logging

Public MustInherit Class Logger
    Implements ILogger

#Region "Constructors"
    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    ''' <summary>
    ''' Leaves _name as Nothing, so subclasses built this way have only GetLogger(name) to give a
    ''' logger name.
    ''' </summary>
    Protected Sub New()
    End Sub

#End Region

#Region "mmbrData"
    Private ReadOnly _name As String

#End Region

#Region "GetLogger"
    Protected Function GetLogger() As ILog
        Return LogManager.GetLogger(_name)
    End Function


    Protected Function GetLogger(ByVal name As String) As ILog
        Return LogManager.GetLogger(name)
    End Function
#End Region

#Region "ILogger"

    Public MustOverride Sub Write(message As Object) Implements ILogger.Write

    Public MustOverride Sub Write(message As Object, exception As Exception) Implements ILogger.Write

#End Region


End Class
End Namespace
