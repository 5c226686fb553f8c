Imports Tests.IxleVoModules

Namespace IxleVoCashBook

    ''' <summary>The demo company's database, reset, and the cash book module as its definitions join it, licensed.</summary>
    Public Class CashBookCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.CBReceipts/Prilelia.IxleVo.CBReceipts/CBReceiptsObjects.xml")
            Licence.Licensed(True)
        End Sub
    End Class
End Namespace
