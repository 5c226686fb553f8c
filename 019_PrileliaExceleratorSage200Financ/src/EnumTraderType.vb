' Lists trader kinds, each with a matching Description attribute text.
Imports System.ComponentModel

Namespace Prilelia.Excelerator.Sage200.Finance
Public Enum EnumTraderType
    <Description("Suppliers")> Suppliers
    <Description("Customers")> Customers
End Enum
End Namespace
