' Wraps a warning message DTO so it can be passed as a warning event's payload.
Imports Prilelia.DTO.Base

Public Class WarningEventArgs

#Region "Public Property"
    Public Property WarningData As WarningMessageDTO
#End Region

#Region "Constructor"
    ''' <summary>
    ''' WarningData stays Nothing until it is assigned.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal warnData As WarningMessageDTO)
        Me.WarningData = warnData
    End Sub
#End Region

End Class
