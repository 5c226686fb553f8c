Imports Prilelia.IxleVo.Common.Core

''' <summary>
''' Builds the code structures of the company from its system keys: NLCCSTR holds the cost centre
''' structure (for example "3"), NLACSTR the account code structure (for example "4-2"), PREXPSTR
''' and PRREVSTR the project expense and revenue code structures. A posting code is the cost
''' centre, a dash and the account code; without a cost centre structure it is the account code.
''' </summary>
Public Class CodeStructureProvider
    Inherits SageBusinessObject
    Implements ICodeStructureProvider

    Public Function GetPostingCode() As PostingCodeStructure Implements ICodeStructureProvider.GetPostingCode
        Dim costCentre As String = SageConfig.GetString("NLCCSTR", String.Empty).Trim()
        Dim account As String = SageConfig.GetString("NLACSTR").Trim()
        Dim posting As String = If(String.IsNullOrEmpty(costCentre), account, costCentre & "-" & account)
        Return New PostingCodeStructure(posting, costCentre) With {.SageConfig = SageConfig, .ProjectConfig = ProjectConfig}
    End Function

    Public Function GetCostCentre() As StructuredCode Implements ICodeStructureProvider.GetCostCentre
        Return New StructuredCode(SageConfig.GetString("NLCCSTR").Trim()) With {.SageConfig = SageConfig, .ProjectConfig = ProjectConfig}
    End Function

    Public Function GetAccountCode() As StructuredCode Implements ICodeStructureProvider.GetAccountCode
        Return New StructuredCode(SageConfig.GetString("NLACSTR").Trim()) With {.SageConfig = SageConfig, .ProjectConfig = ProjectConfig}
    End Function

    Public Function GetPRExpenseCode() As StructuredCode Implements ICodeStructureProvider.GetPRExpenseCode
        Return New PRExpenseCodeStructure(SageConfig.GetString("PREXPSTR").Trim()) With {.SageConfig = SageConfig, .ProjectConfig = ProjectConfig}
    End Function

    Public Function GetPRRevenueCode() As StructuredCode Implements ICodeStructureProvider.GetPRRevenueCode
        Return New PRRevenueCodeStructure(SageConfig.GetString("PRREVSTR").Trim()) With {.SageConfig = SageConfig, .ProjectConfig = ProjectConfig}
    End Function
End Class
