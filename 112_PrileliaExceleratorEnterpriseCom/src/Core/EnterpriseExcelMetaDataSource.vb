' Produces Excel metadata from the common metadata source's result, overlays enterprise range
' permissions from the IP source, and then lets subclasses add fields through
' AdditionalExcelBasicMetaDataField. GetMetaData routes the whole build through the cache provider
' under the subclass's cache key, with InternalGetMetaData as the loader.
Imports Prilelia.Excelerator.Cache
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.IP.Types

Namespace Core
	Public MustInherit Class EnterpriseExcelMetaDataSource
		Implements IExcelMetaDataSource

		Private _IPMetaDataSource As IIPMetaDataSource
		Private _CommonMetaDataSource As IExcelMetaDataSource
		Private _CacheProvider As ICacheProvider

		Protected MustOverride ReadOnly Property GetMetaDataCacheKey() As String

		Public Property IPMetaDataSource() As IIPMetaDataSource
			Get
				Return _IPMetaDataSource
			End Get
			Set(value As IIPMetaDataSource)
				_IPMetaDataSource = value
			End Set
		End Property

		Public Property CommonMetaDataSource() As IExcelMetaDataSource
			Get
				Return _CommonMetaDataSource
			End Get
			Set(value As IExcelMetaDataSource)
				_CommonMetaDataSource = value
			End Set
		End Property

		Public Property CacheProvider() As ICacheProvider
			Get
				Return _CacheProvider
			End Get
			Set(value As ICacheProvider)
				_CacheProvider = value
			End Set
		End Property

		Public Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
			' CacheProvider, CommonMetaDataSource and IPMetaDataSource must all be assigned before
			' the first call.
			Return CacheProvider.Fetch(Of ExcelBasicMetaData)(GetMetaDataCacheKey, AddressOf InternalGetMetaData)
		End Function

		Private Function InternalGetMetaData() As ExcelBasicMetaData
			' The object returned by the common source is changed in place by the merge and the
			' hook, and then returned.
			Dim basicMetaData As ExcelBasicMetaData = CommonMetaDataSource.GetMetaData()
			Dim rangeList As RangePermissionsList = IPMetaDataSource.GetEnterpriseRangeList()
			ExtendedMethod.MergeInIPMetadata(basicMetaData, rangeList)
			AdditionalExcelBasicMetaDataField(basicMetaData)
			Return basicMetaData
		End Function

		''' <summary>
		''' This is empty by default and runs after the IP merge, so overrides see the merged
		''' descriptions, lengths and flags.
		''' </summary>
		Protected Overridable Sub AdditionalExcelBasicMetaDataField(excelBasicMetadata As ExcelBasicMetaData)
		End Sub
	End Class
End Namespace
