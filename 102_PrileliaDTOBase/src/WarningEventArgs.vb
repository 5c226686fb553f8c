''' <summary>
''' Carries a warning message plus flags for ignoring all warnings, continuing, and applying the
''' choice to all warnings of this type.
''' </summary>
Public Class WarningEventArgs
    Public Property WarningData As WarningMessageDTO
    Public Property IgnoreAllWarnings As Boolean
    Public Property ContinueSelected As Boolean
    Public Property ApplyToAllThisType As Boolean
    Public Sub New()

    End Sub

    Public Sub New(warnData As WarningMessageDTO)
        Me.WarningData = warnData
    End Sub
End Class
