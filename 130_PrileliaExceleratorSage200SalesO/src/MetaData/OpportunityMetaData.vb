Imports Prilelia.Excelerator.Types.MetaData

Namespace Prilelia.Excelerator.Sage200.SalesOrder.MetaData

    ''' <summary>
    ''' The CRM opportunity ranges of a quotation sheet: the opportunity a quotation is linked to,
    ''' and what the save or download brings back about it. They are the quotation server's custom
    ''' fields (QuotationDTO.OpportunityID ...), carried in the DTO's custom values.
    ''' </summary>
    Public Class OpportunityMetaData
        Implements Global.Prilelia.Excelerator.Sage200.Types.Interfaces.IOpportunityMetaData

        Public Const OpportunityGroup As String = "Opportunity"

        Public Sub AddOpportunityMetaData(metaData As ExcelBasicMetaData, parentHeader As String) Implements Global.Prilelia.Excelerator.Sage200.Types.Interfaces.IOpportunityMetaData.AddOpportunityMetaData
            metaData.GroupHeadingsList.Add(New ExcelDisplayGroup(OpportunityGroup, "CRM Opportunity", parentHeader))
            metaData.MetaDataFields.Add(New ExcelBasicMetaDataField("QuotationDTO.OpportunityID", HeadDetailInd.Header, "Opportunity ID", OpportunityGroup))
            For Each field In {"OpportunityDescription:Opportunity Description", "TeamId:Team Id", "TeamDescription:Team Description", "Owner:Owner", "CustomerContact:Contact Person"}
                Dim parts = field.Split(":"c)
                metaData.MetaDataFields.Add(New ExcelBasicMetaDataField("QuotationDTO." & parts(0), HeadDetailInd.Header, parts(1), OpportunityGroup).IsDownloadOnly())
            Next
        End Sub
    End Class

End Namespace
