' Carries a cancellation token, a validation result list, a cancelled flag and a progress callback
' through service calls.
Imports System.Threading

Namespace Models
    'Base class to harmonise service args across the system
    Public Class TaskServiceArgs

        Private _validationResults As List(Of ErrorMessageDTO) = Nothing
        Public Property Token As CancellationToken
        ''' <summary>
        ''' The list is created on first read, so callers can add results without a null check, and
        ''' args whose results are never read never allocate it.
        ''' </summary>
        Public ReadOnly Property ValidationResults As List(Of ErrorMessageDTO)
            Get
                If _validationResults Is Nothing Then
                    _validationResults = New List(Of ErrorMessageDTO)
                End If
                Return _validationResults
            End Get
        End Property

        Public Property WasCancelled As Boolean

        Public Property ProgressAction As Action(Of String)

        Public Sub New()
        End Sub

        Public Sub New(token As CancellationToken)
            Me.Token = token
        End Sub

    End Class


End Namespace
