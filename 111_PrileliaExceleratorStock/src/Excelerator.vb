Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.Excelerator.IxleVo.Finance

''' <summary>
''' Stock item master sheet: stock items keyed by warehouse and product, validated and saved
''' through the stock API (which also creates the stock bins the user chose to create).
''' </summary>
Public Class Excelerator
    Inherits MasterExceleratorBase(Of IStockAPI, StockDTO, StockList, StockBaseDTO)

    Public Sub New(ByVal api As IStockAPI)
        MyBase.New(api)
    End Sub

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "StockExcelerator"
        End Get
    End Property

    Dim _keyRangeName As String
    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            If _keyRangeName Is Nothing Then _keyRangeName = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of StockDTO)(Function(x) x.Warehouse)
            Return _keyRangeName
        End Get
    End Property

    Protected Overrides ReadOnly Property ExistsMessageID As String
        Get
            Return "StockAPI.StockAlreadyExist"
        End Get
    End Property

    Protected Overrides ReadOnly Property RecordExistsOptionKey As String
        Get
            Return "StockShowRecordExists"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey As String
        Get
            Return "StockValidateUnchangedFields"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateAllOptionKey As String
        Get
            Return "StockValidateAll"
        End Get
    End Property

End Class
