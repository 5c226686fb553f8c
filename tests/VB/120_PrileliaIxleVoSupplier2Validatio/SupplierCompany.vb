Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Tests.IxleVoModules

Namespace IxleVoSupplier

    ''' <summary>
    ''' The supplier module on the demo company with project DA0370 installed (the suppliers'
    ''' extra details, plsuppgm, are read and written with the supplier).
    ''' </summary>
    Public Class SupplierCompany
        Inherits ModuleCompany

        Public Sub New()
            MyBase.New("assembly://Prilelia.IxleVo.Supplier2.Validation/Prilelia.IxleVo.Supplier2.Validation/SupplierObjects.xml")
            Execute("insert into sysdirm (system_key, key_value) values ('CODDA0370', 'YES')")
        End Sub
    End Class
End Namespace
