''' <summary>
''' Distinct exception type that adds nothing to Exception, so it can be caught by its type alone.
''' </summary>
Public Class RemoveTransactionException
    Inherits Exception
End Class
