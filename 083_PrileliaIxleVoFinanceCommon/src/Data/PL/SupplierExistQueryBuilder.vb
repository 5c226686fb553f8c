' Existence check for a supplier, looking up the supplier key column in plsuppm.
Imports Prilelia.IxleVo.Common.Data


Namespace Data.PL
Public Class SupplierExistQueryBuilder
    Inherits MasterDataExistsQueryBuilderBase

#Region "Abstract Methods"

    Protected Overrides ReadOnly Property MainTableName As String = "plsuppm"

    Public Overrides ReadOnly Property KeyColumn As String = "supplier"

#End Region

End Class
End Namespace
