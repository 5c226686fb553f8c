''' <summary>
''' Supplies sales order metadata by fixing the base class's TBase to SalesOrderBaseDTO.
''' </summary>
Public Class SalesOrderMetaDataSource
    Inherits MetaDataSourceBase(Of Server.Types.SalesOrder.SalesOrderBaseDTO)

End Class
