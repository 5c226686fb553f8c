' Adapts the generic account Excelerator base class to customer records by supplying the
' customer-specific values it reads through overridden properties: a program name, a download
' title, an existing-record message ID and a set of option key names. All data access goes through
' the IAccountAPI passed to the constructor, which hands it straight to the base class, so this
' class holds no records itself.
Imports Prilelia.IxleVo.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.Utility

Imports Prilelia.Excelerator.IxleVo.Finance

Public Class Excelerator
    Inherits AccountExcelerator(Of CustomerDTO, CustomerList, CustomerBaseDTO)

    ''' <summary>
    ''' Backs ValidateUnchangedFieldsOptionKey; unlike the other keys, this value lives in a field,
    ''' though in the shown code it is only set here.
    ''' </summary>
    Private _ValidateUnchangedFieldsOptionKey As String = "CustomerValidateUnchangedFields"

#Region " Construction "

    Protected Overrides ReadOnly Property HelpFileName() As String
        Get
            Return ""
        End Get
    End Property

#End Region

#Region " ProgramName "

    Protected Overrides ReadOnly Property ProgramName() As String
        Get
            Return "CustomerExcelerator"
        End Get
    End Property

#End Region

#Region " About "

    Public Sub About()

    End Sub

#End Region

    ''' <summary>
    ''' Passes the customer API to the base class unchanged; this subclass does no further setup.
    ''' </summary>
    Public Sub New(ByVal accountAPI As IAccountAPI(Of CustomerDTO))

        MyBase.New(accountAPI)

    End Sub

#Region " Prompt Stuff "

    Protected Overrides ReadOnly Property ExistsMessageID() As String
        Get
            Return "CustomerCodeValidatorException.CustomerAlreadyExist"
        End Get
    End Property

    Protected Overrides ReadOnly Property RecordExistsOptionKey() As String
        Get
            Return "CustomerShowRecordExists"
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateUnchangedFieldsOptionKey() As String
        Get
            Return _ValidateUnchangedFieldsOptionKey
        End Get
    End Property

    Protected Overrides ReadOnly Property ValidateAllOptionKey() As String
        Get
            Return "CustomerValidateAll"
        End Get
    End Property

    Protected Overrides ReadOnly Property V1FormatRangesKeyName() As String
        Get
            Return "CustomerUseV1FormatRanges"
        End Get
    End Property

    Protected Overrides ReadOnly Property NotesArraySizeKeyName() As String
        Get
            Return "CustomerNotesArraySize"
        End Get
    End Property

    Protected Overrides ReadOnly Property DownloadTitle() As String
        Get
            Return "Customer Download"
        End Get
    End Property

#End Region

End Class
