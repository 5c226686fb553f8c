Namespace Interfaces
''' <summary>
''' Raised by an API while it works, with the text of the step it has reached.
''' </summary>
Public Class ProgressEventArgs
    Inherits EventArgs

    Public Property Description As String
End Class

''' <summary>
''' Raised by an API when its progress display may close.
''' </summary>
Public Class HideProgressEventArgs
    Inherits EventArgs
End Class
End Namespace
