' Holds the group-heading names shared by the supplier column definitions.
Namespace Prilelia.Excelerator.Sage200.Suppliers
Public Module GroupNames
    Public Const Bank As String = "Bank"
    Public Const SupplierPayment As String = "Supplier Payment"
End Module
End Namespace
