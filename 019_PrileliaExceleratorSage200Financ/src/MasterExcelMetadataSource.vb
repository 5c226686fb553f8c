' Base for Excel metadata sources over a master DTO type. GetMetaData creates an empty metadata
' object, adds the shared Update Status field, and then has the subclass add its module fields. A
' subclass can override DefineMasterMetadata to change that shared field and must implement
' DefineModuleMetadata.
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Sage200.Shared.Interfaces
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Sage200.Server.Types

Namespace Prilelia.Excelerator.Sage200.Finance
''' <summary>
''' Contains basic metadata only, no hooktypes. So for finance modules.
''' </summary>
Public MustInherit Class MasterExcelMetadataSource(Of TMaster As MasterDTO)
    Inherits MetaDataSourceBase
    Implements IExcelMetaDataSource

    Protected Sub New()
    End Sub

    Protected Overridable Sub DefineMasterMetadata(metaData As ExcelBasicMetaData)
        metaData.MetaDataFields.Add(Of TMaster)(Function(x) x.UpdateStatus, HeadDetailInd.None, "", "Update Status").
            Tooltip = "This range will show the status of a record - new, update or invalid"
    End Sub


    Protected MustOverride Sub DefineModuleMetadata(metaData As ExcelBasicMetaData)

    Public Overridable Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
        Dim metaData = New ExcelBasicMetaData
        ' Master fields are defined before the module fields, so a subclass already finds the
        ' status field present when its own definitions run.
        DefineMasterMetadata(metaData)
        DefineModuleMetadata(metaData)

        Return metaData
    End Function
End Class
End Namespace
