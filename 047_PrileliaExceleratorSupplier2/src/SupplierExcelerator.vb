Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

''' <summary>
''' Supplier version of the account spreadsheet tool. It supplies only names, option keys and
''' titles, and passes the supplier types as the base class's type arguments.
''' </summary>
Public Class SupplierExcelerator
    Inherits AccountExcelerator(Of SupplierDTO, SupplierList, SupplierBaseDTO)

    ''' <summary>
    ''' All of the spreadsheet work is done by AccountExcelerator through this supplier account API.
    ''' </summary>
    Public Sub New(ByVal accountAPI As IAccountAPI(Of SupplierDTO))
        MyBase.New(accountAPI)
    End Sub

    Protected Overrides ReadOnly Property HelpFileName() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overrides ReadOnly Property ProgramName() As String
        Get
            ' Name the base class uses to identify this program.
            Return "SupplierExcelerator"
        End Get
    End Property

    Protected Overrides ReadOnly Property ExistsMessageID() As String
        Get
            ' Message key shown when an upload meets a supplier code that already exists.
            Return "SupplierCodeValidatorException.SupplierAlreadyExist"
        End Get
    End Property

    Protected Overrides ReadOnly Property RecordExistsOptionKey() As String
        Get
            ' Each option key carries the Supplier prefix, so the supplier settings are kept under
            ' names of their own, apart from the other account types.
            Return "SupplierShowRecordExists"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey() As String
        Get
            Return "SupplierValidateUnchangedFields"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateAllOptionKey() As String
        Get
            Return "SupplierValidateAll"
        End Get
    End Property

    Protected Overrides ReadOnly Property V1FormatRangesKeyName() As String
        Get
            ' Option key for whether the older V1 range layout is used.
            Return "SupplierUseV1FormatRanges"
        End Get
    End Property

    Protected Overrides ReadOnly Property NotesArraySizeKeyName() As String
        Get
            Return "SupplierNotesArraySize"
        End Get
    End Property

    Protected Overrides ReadOnly Property DownloadTitle() As String
        Get
            ' Title of the supplier download window.
            Return "Supplier Download"
        End Get
    End Property

End Class
