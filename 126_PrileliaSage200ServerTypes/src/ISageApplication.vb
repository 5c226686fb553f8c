''' <summary>
''' Interface for the SharedApplication declaration
''' </summary>
Public Interface ISageApplication


#Region "Read Only Properties"

    ReadOnly Property ActiveUserName As String

    ReadOnly Property ActiveUserNumber As Integer

    ReadOnly Property SageVersion As Integer

#End Region

#Region "Sage Connect / Disconnect"

    ''' <summary>
    ''' Overload taking explicit user credentials; the parameterless overload below takes none, and
    ''' both report the outcome as a Boolean.
    ''' </summary>
    Function Connect(userName As String, password As String) As Boolean

    Function Connect() As Boolean

    Function IsSage2013AndHigher() As Boolean

    ''' <summary>
    ''' Takes a company name plus a password separate from the user credentials passed to Connect,
    ''' and returns a Boolean result.
    ''' </summary>
    Function SetActiveCompany(companyName As String, password As String) As Boolean

    Function Disconnect() As Boolean

    Function GetActiveCompanyName() As String

#End Region

#Region "GetAvailableCompanies"

    ''' <summary>
    ''' Returns the companies as CompanyDetailDTO objects carrying their names and contact details.
    ''' </summary>
    Function GetAvailableCompanies() As List(Of CompanyDetailDTO)

#End Region

End Interface
