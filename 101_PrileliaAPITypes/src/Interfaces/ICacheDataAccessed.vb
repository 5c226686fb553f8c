Namespace Interfaces

''' <summary>
''' Entities that may be held in caches (app caches, or Silverlight data caches),
''' need to have a DataAccessed property so the cache may be serviced to remove
''' old entities.
''' </summary>
Public Interface ICacheDataAccessed

  ''' <summary>
  ''' Gets the date this object was last accessed.
  ''' </summary>
  Property DataAccessed() As Integer

End Interface

End Namespace
