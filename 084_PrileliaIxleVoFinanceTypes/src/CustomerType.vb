''' <summary>
''' Two-valued choice between Customer and Supplier; Customer has the value zero.
''' </summary>
Public Enum CustomerType
    Customer
    Supplier
End Enum
