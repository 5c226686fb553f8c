' Supplies posting metadata by forwarding each request to a budget-actuals API object, which must
' be assigned through BudgetActualsAPI before GetMetaData is called.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

Public Class PostingMetadataSource
    Implements IMetaDataSource

    Private _BudgetActualsAPI As IBudgetActualsAPI

    Public Property BudgetActualsAPI() As IBudgetActualsAPI
        Get
            Return _BudgetActualsAPI
        End Get
        Set(ByVal value As IBudgetActualsAPI)
            _BudgetActualsAPI = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever GetPostingMetadata yields, unchanged and uncached; if the property is still
    ''' Nothing, the call throws.
    ''' </summary>
    Public Function GetMetaData() As Prilelia.API.Types.MetaData.MetaDataDefinition Implements Prilelia.API.Types.Interfaces.IMetaDataSource.GetMetaData
        Return BudgetActualsAPI.GetPostingMetadata()

    End Function

End Class
