Imports Tests.IxleVoModules

Namespace IxleVoCostOfSaleCodes

    ''' <summary>The demo company's database, reset, and the cost of sale codes module as its definitions join it, licensed.</summary>
    Public Class CodesCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.CostOfSaleCodes/Prilelia.IxleVo.CostOfSaleCodes/CostOfSaleCodesObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
