Namespace Browse

    ''' <summary>
    ''' Marks the browse services of the server side, so that the per-company caching and the Sage
    ''' 200 connection checks are applied to all of them.
    ''' </summary>
    Public Interface IBrowseServerServices
    End Interface

End Namespace
