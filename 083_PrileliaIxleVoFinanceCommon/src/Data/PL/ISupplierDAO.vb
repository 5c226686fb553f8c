Imports Prilelia.IxleVo.Finance.Common.DAO
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Data.PL
    ''' <summary>Purchase ledger suppliers, with their contacts and notes.</summary>
    Public Interface ISupplierDAO
        Inherits Account.IAccountMasterDAO(Of SupplierDTO)
    End Interface

    ''' <summary>Contacts of purchase ledger suppliers.</summary>
    Public Interface ISupplierContactsDAO
        Inherits IContactsBaseDAO
    End Interface

    ''' <summary>Notes of purchase ledger suppliers.</summary>
    Public Interface ISupplierNotesDAO
        Inherits INotesBaseDAO
    End Interface
End Namespace
