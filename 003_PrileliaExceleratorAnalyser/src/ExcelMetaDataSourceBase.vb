Imports Prilelia.Excelerator.Types.MetaData

Namespace Global.Prilelia.Excelerator.IxleVo.Finance
    ''' <summary>
    ''' A sheet's ranges that a module builds whole in GetMetaData (the analyser's budgets and
    ''' actuals); the master record modules build theirs on MasterExcelMetaDataSourceBase instead.
    ''' </summary>
    Public MustInherit Class ExcelMetaDataSourceBase
        Implements Prilelia.Excelerator.Types.Interfaces.IExcelMetaDataSource

        Public MustOverride Function GetMetaData() As ExcelBasicMetaData Implements Prilelia.Excelerator.Types.Interfaces.IExcelMetaDataSource.GetMetaData
    End Class
End Namespace
