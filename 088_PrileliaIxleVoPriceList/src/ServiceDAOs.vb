Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.PriceList

''' <summary>
''' The sales order services (opservm) a sales price list line may price instead of a product.
''' </summary>
Public Class OPServiceDAO
    Inherits SageBaseDAO
    Implements IOPServiceDAO

    Public Sub New()
        MyBase.New(SageModules.Sales)
    End Sub

    ''' <summary>
    ''' GetData and GetAllData both build on this select, so MapRow's positions 0 to 4 must follow
    ''' its column order: service, description, unit_code, list_price, cost.
    ''' </summary>
    Private ReadOnly Property SelectSQL As String
        Get
            Return "select service, description, unit_code, list_price, cost from " & FullTableName("opservm")
        End Get
    End Property

    ''' <summary>Nothing when there is no such service.</summary>
    Public Function GetData(product As String) As OPServiceDTO Implements IOPServiceDAO.GetData
        Dim parameters = CreateDbParameters()
        ' The argument is named product but matches the service column; Nothing becomes an empty
        ' string and trailing spaces are trimmed, and FirstOrDefault gives Nothing when no row
        ' matches.
        parameters.AddWithValue("service", If(product, String.Empty).TrimEnd())
        Return AdoTemplate.QueryWithRowMapperDelegate(Of OPServiceDTO)(CommandType.Text, SelectSQL & " where service = @service", AddressOf MapRow, parameters).FirstOrDefault()
    End Function

    Public Function GetAllData() As List(Of OPServiceDTO) Implements IOPServiceDAO.GetAllData
        ' Every service, ordered by code and copied into a List.
        Return AdoTemplate.QueryWithRowMapperDelegate(Of OPServiceDTO)(CommandType.Text, SelectSQL & " order by service", AddressOf MapRow).ToList()
    End Function

    Private Function MapRow(reader As IDataReader, rowNum As Integer) As OPServiceDTO
        ' The service code in column 0 goes into Product, and list_price and cost are read as
        ' Decimal; the text columns are trimmed of trailing spaces.
        Return New OPServiceDTO() With {.Product = reader.GetString(0).TrimEnd(), .Description = reader.GetString(1).TrimEnd(),
            .Unit = reader.GetString(2).TrimEnd(), .ListPrice = reader.GetDecimal(3), .Cost = reader.GetDecimal(4)}
    End Function
End Class

''' <summary>
''' The purchase order services (poservm) a purchase price list line may price instead of a product.
''' </summary>
Public Class POServiceDAO
    Inherits SageBaseDAO
    Implements IPOServiceDAO

    Public Sub New()
        MyBase.New(SageModules.PurchaseOrders)
    End Sub

    ''' <summary>
    ''' This has the same shape as the sales select but reads poservm, with last_price in position 3
    ''' where the sales table has list_price.
    ''' </summary>
    Private ReadOnly Property SelectSQL As String
        Get
            Return "select service, description, unit_code, last_price, cost from " & FullTableName("poservm")
        End Get
    End Property

    ''' <summary>Nothing when there is no such service.</summary>
    Public Function GetData(product As String) As POServiceDTO Implements IPOServiceDAO.GetData
        Dim parameters = CreateDbParameters()
        ' The lookup uses the same empty-for-Nothing and trim rule as the sales lookup;
        ' FirstOrDefault gives Nothing when no service matches.
        parameters.AddWithValue("service", If(product, String.Empty).TrimEnd())
        Return AdoTemplate.QueryWithRowMapperDelegate(Of POServiceDTO)(CommandType.Text, SelectSQL & " where service = @service", AddressOf MapRow, parameters).FirstOrDefault()
    End Function

    Public Function GetAllData() As List(Of POServiceDTO) Implements IPOServiceDAO.GetAllData
        ' Every purchase service, ordered by code and copied into a List.
        Return AdoTemplate.QueryWithRowMapperDelegate(Of POServiceDTO)(CommandType.Text, SelectSQL & " order by service", AddressOf MapRow).ToList()
    End Function

    Private Function MapRow(reader As IDataReader, rowNum As Integer) As POServiceDTO
        ' Unlike the sales mapping, the code in column 0 goes into Service, and last_price goes
        ' into LastPrice as a Decimal.
        Return New POServiceDTO() With {.Service = reader.GetString(0).TrimEnd(), .Description = reader.GetString(1).TrimEnd(),
            .Unit = reader.GetString(2).TrimEnd(), .LastPrice = reader.GetDecimal(3), .Cost = reader.GetDecimal(4)}
    End Function
End Class
