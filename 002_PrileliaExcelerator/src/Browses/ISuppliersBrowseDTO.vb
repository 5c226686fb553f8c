' Interface requiring implementers to expose a read-write string SuppliersCode property.
Namespace Prilelia.Excelerator.Browses
Public Interface ISuppliersBrowseDTO
    Property SuppliersCode As String
End Interface
End Namespace
