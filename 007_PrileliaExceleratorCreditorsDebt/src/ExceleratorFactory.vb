''' <summary>
''' The aged debtors module's factory: its objects come from AgedDebtorsExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.CreditorsDebtors/Prilelia.Excelerator.CreditorsDebtors/AgedDebtorsExceleratorObjects.xml"
        End Get
    End Property
End Class
