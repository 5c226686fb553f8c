''' <summary>
''' Browse data arguments for nominal accounts that add a single flag, GetNotAllowedJournalAccounts.
''' Each of the three constructors sets the flag once, and it cannot change afterwards. Each
''' constructor passes its other arguments unchanged to the matching ActiveBrowseGetDataArgs
''' constructor: the inactive flag and field list; the field list only; or the inactive flag,
''' selected codes and field list.
''' </summary>
Public Class NominalAccountsDataServiceArgs
    Inherits Browse.ActiveBrowseGetDataArgs

    Public Sub New(ByVal getInactive As Boolean, ByVal getTheseFields As List(Of String), getJournalAllowedAccounts As Boolean)
        MyBase.New(getInactive, getTheseFields)
        _GetNotAllowedJournalAccounts = getJournalAllowedAccounts
    End Sub

    Public Sub New(ByVal getTheseFields As List(Of String), getNotAllowedJournalAccounts As Boolean)
        MyBase.New(getTheseFields)
        _GetNotAllowedJournalAccounts = getNotAllowedJournalAccounts
    End Sub

    Public Sub New(ByVal getInactive As Boolean, selectCodes As List(Of Object), getTheseFields As List(Of String), getNotAllowedJournalAccounts As Boolean)
        MyBase.New(getInactive, selectCodes, getTheseFields)
        _GetNotAllowedJournalAccounts = getNotAllowedJournalAccounts
    End Sub

    ''' <summary>
    ''' Identifies if data is to be processed for Journal Account Browse.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetNotAllowedJournalAccounts() As Boolean
        Get
            Return _GetNotAllowedJournalAccounts
        End Get
    End Property


    Private _GetNotAllowedJournalAccounts As Boolean

End Class
