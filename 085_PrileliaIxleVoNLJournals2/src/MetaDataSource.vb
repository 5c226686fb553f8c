Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.GL

''' <summary>
''' Meta data source object to build bean dictionary by DTO attributes
''' </summary>
''' <remarks>
''' Bean dictionary will discovery relations between DTO by explictly categorize relations type
''' </remarks>
Public Class MetaDataSource
	Implements IMetaDataSource

	''' <summary>
	''' If IMetaDataSource chains, GetMetaData method will be called until call next level becomes nothing
	''' </summary>
	''' <remarks>
	''' Here just provide attribute based bean dictionary builder instance
	''' 
	''' Support chains that provide multi-level of bean dictionary to build single meta data object
	''' Original bean dictionary bulider could be realised as the source to chain upon
	''' Partial data structure embedded/exported by original bean dictionary bulider could be replaced/extended
	''' 
	''' </remarks>
	Public Function GetMetaData() As Prilelia.API.Types.MetaData.MetaDataDefinition Implements IMetaDataSource.GetMetaData
		' A new attribute-based builder is created on each call. It reads the metadata from
		' the attributes on NLJournalBaseDTO.
		Dim metaDataBuilder As New Prilelia.API.Types.MetaData.AttributeBasedMetadataBuilder
		Return metaDataBuilder.GetDTOInformation(GetType(NLJournalBaseDTO))
	End Function

End Class

#Region "NLJournalAPILicence"

''' <summary>
''' Licence selected by NLJournalsAPI.LicenceServiceFactory whenever the install is not
''' Excelerator.
''' </summary>
Public Class NLJournalAPILicence
	Inherits Prilelia.API.Framework.Licence.LicenceService

	Public Overrides ReadOnly Property EnterpriseProductCode As String
		Get
			Return "E1000NLJENAPIPR"
		End Get
	End Property

	Public Overrides ReadOnly Property ProductCode As String
		Get
			Return "E1000NLJSTAPIPR"
		End Get
	End Property

End Class

#End Region
