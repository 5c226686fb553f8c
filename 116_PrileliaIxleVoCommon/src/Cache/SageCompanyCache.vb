Namespace Cache
    ''' <summary>
    ''' A cache of data read from one company's database ("SageCompanyCache",
    ''' "SageMasterCompanyCache", "SystemKeyCache"). It must be emptied when another company is
    ''' selected, so every instance can be cleared at once through SageCompanyCacheController.
    ''' </summary>
    Public Class SageCompanyCache
        Inherits Spring.Caching.NonExpiringCache

        Private Shared ReadOnly _instances As New List(Of WeakReference)

        Public Sub New()
            SyncLock _instances
                _instances.Add(New WeakReference(Me))
            End SyncLock
        End Sub

        Friend Shared Sub ClearAll()
            SyncLock _instances
                _instances.RemoveAll(Function(w) Not w.IsAlive)
                For Each reference In _instances
                    Dim cache = TryCast(reference.Target, SageCompanyCache)
                    If cache IsNot Nothing Then cache.Clear()
                Next
            End SyncLock
        End Sub
    End Class

    Public Class SageCompanyCacheController
        Implements ISageCompanyCacheController

        Public Sub ClearAllSageCompanyCaches() Implements ISageCompanyCacheController.ClearAllSageCompanyCaches
            SageCompanyCache.ClearAll()
        End Sub
    End Class
End Namespace
