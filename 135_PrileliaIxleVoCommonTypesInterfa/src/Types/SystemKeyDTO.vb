Namespace Global.Prilelia.IxleVo.Common.Types
    ''' <summary>
    ''' One system key row: the key, its value, and whether it is not yet stored.
    ''' </summary>
    Public Class SystemKeyDTO
        Public Sub New(systemKey As String, isNew As Boolean, value As String)
            Me.SystemKey = systemKey
            Me.IsNew = isNew
            Me.Value = value
        End Sub

        Public Property SystemKey As String
        Public Property IsNew As Boolean
        Public Property Value As String
    End Class
End Namespace
