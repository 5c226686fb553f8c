Imports Tests.IxleVoModules

Namespace IxleVoAgedDebtors

    ''' <summary>The demo company's database, reset, and the aged debtors module as its definitions join it, licensed.</summary>
    Public Class AgedCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.AgedDebtors/Prilelia.IxleVo.AgedDebtors/AgedDebtorsObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
