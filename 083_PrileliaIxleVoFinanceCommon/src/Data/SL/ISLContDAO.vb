Imports Prilelia.IxleVo.Finance.Common.DAO

Namespace Data.SL
    ''' <summary>Contacts of sales ledger customers.</summary>
    Public Interface ISLContDAO
        Inherits IContactsBaseDAO
    End Interface

    ''' <summary>Notes of sales ledger customers.</summary>
    Public Interface ICustomerNotesDAO
        Inherits INotesBaseDAO
    End Interface
End Namespace
