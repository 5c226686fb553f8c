Namespace Cache
    ''' <summary>
    ''' Interface to try to expand the generic Cache Controller in 
    ''' the SDOSuite so it becomes a little more generic and expandable.
    ''' </summary>
    Public Interface ISageCompanyCacheController
        ''' <summary>
        ''' Careful with this one if you do not know
        ''' how the system works already.
        ''' </summary>
        ''' <remarks>
        ''' Clears all the caches from the system.
        ''' </remarks>
        Sub ClearAllSageCompanyCaches()
    End Interface
End Namespace
