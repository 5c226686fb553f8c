Imports Tests.IxleVoModules

Namespace IxleVoBudgetActuals

    ''' <summary>The demo company's database, reset, and the budgets against actuals module as its definitions join it, licensed.</summary>
    Public Class BudgetCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.BudgetActuals/Prilelia.IxleVo.BudgetActuals/BudgetActualsObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
