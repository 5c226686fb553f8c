Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.DAO
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Spring.Data.Generic

Namespace Data.Account
    ''' <summary>
    ''' The master DAO of a ledger account (customer or supplier).
    ''' </summary>
    Public Interface IAccountMasterDAO(Of T As AccountBaseDTO)
        Inherits IMasterCodeDAO(Of T, AccountDownloadDTO)
        Inherits IAccountDAO
    End Interface

    ''' <summary>
    ''' Reads ledger accounts with their contacts and notes, which the derived DAO's ContactsDAO and
    ''' NotesDAO hold.
    ''' </summary>
    Public MustInherit Class AccountBaseDAO(Of T As {AccountBaseDTO, New})
        Inherits MasterCodeDAO(Of T, AccountDownloadDTO)
        Implements IAccountMasterDAO(Of T)

        Protected Sub New(sageModule As SageModules)
            MyBase.New(sageModule)
        End Sub

        Protected MustOverride ReadOnly Property ContactsDAO As IContactsBaseDAO
        Protected MustOverride ReadOnly Property NotesDAO As INotesBaseDAO

        Protected Overrides Function CreateMapper() As IRowMapper(Of T)
            Return New DTOMapper(Of T)(GetDBHelper())
        End Function

        ''' <summary>Adds each account's contacts and notes; accounts not found (Nothing) are skipped.</summary>
        Protected Sub PopulateAdditionalData(accounts As IEnumerable(Of T))
            For Each accountDTO In accounts
                If accountDTO IsNot Nothing Then
                    accountDTO.Contacts = ContactsDAO.GetData(accountDTO.AccountCode)
                    accountDTO.Notes = NotesDAO.GetData(accountDTO.AccountCode).ToList()
                End If
            Next
        End Sub

        Public Function GetAccount(account As String) As AccountBaseDTO Implements IAccountDAO.GetAccount
            Return GetData(account)
        End Function
    End Class

    ''' <summary>
    ''' The columns every ledger account table has; the derived helper adds its own table's.
    ''' Properties held in no column of these tables are left out of reads and writes.
    ''' </summary>
    Public MustInherit Class AccountDBHelper(Of T As AccountBaseDTO)
        Inherits MasterDBHelper(Of T)

        Protected Overridable Function CreateBaseTableBindings() As DTOToDBBindings
            Dim bindings As New DTOToDBBindings
            With bindings
                .Add("Name", "name")
                .Add("Alpha", "alpha")
                .Add("Address1", "address1")
                .Add("Address2", "address2")
                .Add("Address3", "address3")
                .Add("Address4", "address4")
                .Add("PostCode", "address6")
                .Add("AnalysisCodes.Code1", "analysis_codes1")
                .Add("AnalysisCodes.Code2", "analysis_codes2")
                .Add("AnalysisCodes.Code3", "analysis_codes3")
                .Add("Telephone", "telephone")
                For Each notHeld In {"TownCity", "StateRegion", "ISOCountryCode", "Country", "County", "Email", "DateCreated", "Bic", "IBAN", "TransactionEmail", "SingleNoteText", "YTDSales", "CumulativeSales"}
                    .Add(New DTOBinding(notHeld, "", DTOBindingMode.IsMissing))
                Next
            End With
            ExcludeSaveStatusFields(bindings, "")
            ExcludeSaveStatusFields(bindings, "AnalysisCodes")
            Return bindings
        End Function
    End Class

    ''' <summary>
    ''' Maps a row of an account browse query (code, name, alpha, address lines, postcode).
    ''' </summary>
    Public Class AccountDownloadMapper
        Implements IRowMapper(Of AccountDownloadDTO)

        Public Function MapRow(reader As IDataReader, rowNum As Integer) As AccountDownloadDTO Implements IRowMapper(Of AccountDownloadDTO).MapRow
            Dim text = Function(i As Integer) If(reader.IsDBNull(i), String.Empty, reader.GetValue(i).ToString().TrimEnd())
            Return New AccountDownloadDTO() With {
                .AccountCode = text(0), .Name = text(1), .Alpha = text(2),
                .Address1 = text(3), .Address2 = text(4), .Address3 = text(5), .Address4 = text(6),
                .PostCode = text(reader.FieldCount - 1)}
        End Function
    End Class
End Namespace
