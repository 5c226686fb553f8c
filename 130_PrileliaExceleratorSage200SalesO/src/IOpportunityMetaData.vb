' Declares one method that adds entries to an ExcelBasicMetaData under a named parent header.
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.Sage200.SalesOrder
Public Interface IOpportunityMetaData
    Sub AddOpportunityMetaData(metaData As ExcelBasicMetaData, parentHeader As String)
End Interface
End Namespace
