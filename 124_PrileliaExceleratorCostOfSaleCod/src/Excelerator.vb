' Binds the generic master-record Excelerator to the cost of sale codes API and DTO types. It also
' supplies the program name, key range name, option keys and message ID that the base class reads.
' Downloads go through Download, which copies FinanceBrowseAPI onto DownloadBrowse and then passes
' that browse to InternalDownload. Both properties must therefore be assigned before a download
' starts.
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales
Imports Prilelia.Excelerator.IxleVo.Finance
Imports System.Linq.Expressions
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Shared.Forms

Public Class Excelerator
	Inherits MasterExceleratorBase(Of ICostOfSaleCodesAPI, CostOfSaleCodesDTO, CostOfSaleCodesList, CostOfSaleCodesBaseDTO)


	Protected Overrides ReadOnly Property ProgramName As String
		Get
			Return "CostOfSaleCodesExcelerator"
		End Get
	End Property

	Public Property FinanceBrowseAPI As ICostOfSaleCodesBrowseAPI

	Public Property DownloadBrowse As Download.CostOfSaleCodesDownload(Of CostOfSaleCodesDownloadDTO)

	''' <summary>
	''' Public entry point that only forwards to Download.
	''' </summary>
	Public Sub DownloadCostOfSaleCodesInformation()

		Download()

	End Sub

	Public Sub About()
	End Sub

	Public Sub New(api As ICostOfSaleCodesAPI)
		MyBase.New(api)
	End Sub

	Private _keyRangeName As String

	Public Overrides ReadOnly Property KeyRangeName As String
		Get
			If _keyRangeName Is Nothing Then
				' Built once from the SalesGLCategory expression and cached, so later reads return
				' the stored name.
				_keyRangeName = Utils.GetFullPropertyName(Of CostOfSaleCodesDTO)(Function(x) x.SalesGLCategory)
			End If
			Return _keyRangeName
		End Get
	End Property

	Protected Overrides ReadOnly Property ValidateAllOptionKey As String
		Get
			Return "CostOfSalesValidateAll"
		End Get
	End Property

	Private _ValidateUnchangedFieldsOptionKey As String = "CostOfSalesValidateUnchangedFields"

	Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey As String
		Get
			Return _ValidateUnchangedFieldsOptionKey
		End Get
	End Property


	Protected Overrides ReadOnly Property ExistsMessageID As String
		Get
			Return "CostOfSalesCodeAPI.CostOfSalesCodeAlreadyExist"
		End Get
	End Property

	Protected Overrides ReadOnly Property RecordExistsOptionKey As String
		Get
			Return "CostOfSalesShowRecordExists"
		End Get
	End Property


	Public Sub Download()
		' The browse's GetData reads from this API, so it is copied across on every download
		' before InternalDownload receives the browse.
		DownloadBrowse.FinanceBrowseAPI = FinanceBrowseAPI
		InternalDownload(Of CostOfSaleCodesDownloadDTO)(DownloadBrowse)
	End Sub


End Class

Public Module GroupName
#Region "Test Macros"
       Public Const COS As String = "Main"
#End Region

End Module
