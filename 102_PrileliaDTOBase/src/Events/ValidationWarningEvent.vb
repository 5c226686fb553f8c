' Pairs a warning's event arguments with the validation mode in effect. Both are fixed at
' construction and exposed read-only, so handlers receive them together.
Namespace Events
''' <summary>
''' Class used in core for client to handle warnings
''' </summary>
Public Class ValidationWarningEvent
    Private _WarningArgs As WarningEventArgs

    Private _ValidationMode As Enums.ValidationMode

    Public ReadOnly Property WarningArgs As WarningEventArgs
        Get
            Return _WarningArgs
        End Get
    End Property

    Public ReadOnly Property ValidationMode As Enums.ValidationMode
        Get
            Return _ValidationMode
        End Get
    End Property

    ''' <summary>
    ''' Stores both values as given, and a null warnArgs is accepted.
    ''' </summary>
    Public Sub New(ByVal warnArgs As WarningEventArgs, ByVal validationMode As Enums.ValidationMode)
        _WarningArgs = warnArgs
        _ValidationMode = validationMode
    End Sub
End Class
End Namespace
