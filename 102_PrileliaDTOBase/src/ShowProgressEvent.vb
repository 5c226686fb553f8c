''' <summary>
''' A progress event
''' </summary>
Public Class ShowProgressEvent
    ''' <summary>
    ''' True only from the parameterless constructor. The message constructor sets it False, and a
    ''' null message there replaces the empty default with Nothing.
    ''' </summary>
    Public ReadOnly HideProgress As Boolean

    Private _ProgressMessage As String = String.Empty
    Public ReadOnly Property ProgressMessage() As String
        Get
            Return _ProgressMessage
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        HideProgress = True
    End Sub

    Public Sub New(ByVal progressMsg As String)
        _ProgressMessage = progressMsg
        HideProgress = False
    End Sub
End Class
