' Generic base for account code DAOs built on GLCodeDAO, adding deletion by account code from
' MasterTableName.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Cache
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL

    Public MustInherit Class AccountCodeCommonDAO(Of TAccountCode As {AccountCodeCommonDTO, New}, TDownloadDTO As AccountCodeCommonDownloadDTO)
        Inherits GLCodeDAO(Of TAccountCode, TDownloadDTO)

        Protected Property Params As Spring.Data.Common.DbParameters = Nothing

        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The attribute names SageMasterCompanyCache for invalidation on Delete; quotes in the
        ''' code are doubled, and Nothing deletes rows whose account_code is empty.
        ''' </summary>
        <Prilelia.API.Framework.Cache.InvalidateCacheByType("SageMasterCompanyCache")>
        Public Overrides Sub Delete(accountCode As String)
            Dim sqlString = "delete from " & Me.MasterTableName & " where account_code = '" & If(accountCode, String.Empty).Replace("'", "''") & "'"
            MyBase.AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlString)
        End Sub

    End Class

End Namespace
