#Region "Imports"
Imports Prilelia.API.Types.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.API.Framework.MetaData

#End Region

''' <summary>
''' This class populates the PL Invoice MetaData by providing a method named GetMetaData().
''' At run time, Spring will
''' invoke all methods called GetMetaData within the assembly, get the MetaDataDefinition struct and
''' place it in a collection of MetaData for other assemblies.
''' </summary>
''' <remarks>The GetMetaData method will be checked for as part of configuration.
''' To include in configuration add the following to doc/PL.xml file
'''        <object id="PLInvoiceMetaDataSource" type="Prilelia.IxleVo.PLInvoice2.MetaDataSource" singleton="false" lazy-init="true" />
''' </remarks>
Public Class MetaDataSource
    Implements IMetaDataSource

#Region "private  Fields"

    ''' <summary>
    ''' Holds the result of the last call and is overwritten each time.
    ''' </summary>
    Private _metaDataDefinition As MetaDataDefinition

#End Region

#Region "public  Methods"

    ''' <summary>
    ''' Builds the metadata from PLInvoiceBaseDTO through DTOUtils on every call. The stored field
    ''' is never read back, so no cached result is returned.
    ''' </summary>
    Public Function GetMetaData() As Prilelia.API.Types.MetaData.MetaDataDefinition Implements Prilelia.API.Types.Interfaces.IMetaDataSource.GetMetaData
        _metaDataDefinition = DTOUtils.GetDTOInformation(GetType(PLInvoiceBaseDTO))
        Return _metaDataDefinition
    End Function

#End Region

End Class
