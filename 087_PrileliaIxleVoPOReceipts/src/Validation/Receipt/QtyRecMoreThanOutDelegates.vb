' Event handler signatures raised when a received quantity exceeds the outstanding quantity or the
' allowed tolerance.
Namespace Validation.Receipt
    Public Delegate Sub QtyRecMoreThanOutDelegate(ByVal sender As Object, ByVal eventArgs As RecMoreThanOutstandingEventArgs)
    Public Delegate Sub QtyRecMoreThanToleranceDelegate(ByVal sender As Object, ByVal eventArgs As RecMoreThanOutstandingEventArgs)
End Namespace
