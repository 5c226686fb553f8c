Imports Prilelia.Licence.Online.Types.Enterprise

Namespace Enterprise

''' <summary>
''' Every GetSummary form returns Nothing both on error and when there is no licence, so a caller
''' cannot tell the two apart from the result alone. Each operation has a sync and an async form,
''' and both must give the same result.
''' </summary>
Public Interface IEnterpriseLicenceSummariser
  ''' <summary>
  ''' Obtains an enterprise licence summary, with all the progress and usage details
  ''' </summary>
  ''' <param name="productCode">Code of the Enterprise product</param>
  ''' <param name="userIdentifier">For a given user, which could be serial, name, email or invitation id</param>
  ''' <returns>Summary, or null if error, or no licence.</returns>
  Function GetSummary(productCode As String, userIdentifier As String) As EnterpriseLicenceSummary

  ''' <summary>
  ''' Obtains an enterprise licence summary, with all the progress and usage details
  ''' </summary>
  ''' <param name="productCode">Code of the Enterprise product</param>
  ''' <param name="userIdentifier">For a given user, which could be serial, name, email or invitation id</param>
  ''' <returns>Summary, or null if error, or no licence.</returns>
  Function GetSummaryAsync(productCode As String, userIdentifier As String) As Task(Of EnterpriseLicenceSummary)

  ''' <summary>
  ''' Obtains an enterprise licence summary, with all the progress and usage details. Assumes
  ''' the current computer is the userIdentifier
  ''' </summary>
  ''' <param name="productCode">Code of the Enterprise product</param>
  ''' <returns>Summary, or null if error, or no licence.</returns>
  Function GetSummary(productCode As String) As EnterpriseLicenceSummary


  ''' <summary>
  ''' Obtains an enterprise licence summary, with all the progress and usage details. Assumes
  ''' the current computer is the userIdentifier
  ''' </summary>
  ''' <param name="productCode">Code of the Enterprise product</param>
  ''' <returns>Summary, or null if error, or no licence.</returns>
  Function GetSummaryAsync(productCode As String) As Task(Of EnterpriseLicenceSummary)

  ''' <summary>
  ''' Obtains a list of info and warning messages for the current licence
  ''' </summary>
  Function GetLicenceMessages() As List(Of String)

  ''' <summary>
  ''' Obtains a list of info and warning messages for the current licence
  ''' </summary>
  Function GetLicenceMessagesAsync() As Task(Of List(Of String))

  ''' <summary>
  ''' Checks the list for info/warning/error messages. Lists with no messages at all are valid.
  ''' </summary>
  Function ValidateUserList(newUserList As List(Of EnterpriseProductDto)) As List(Of String)
  ''' <summary>
  ''' Async form of ValidateUserList. An empty returned list means the new user list is valid; any
  ''' entry, even an info message, means there is something to report.
  ''' </summary>
  Function ValidateUserListAsync(newUserList As List(Of EnterpriseProductDto)) As Task(Of List(Of String))

  ''' <summary>
  ''' userIdentifier takes the same forms as in GetSummary: serial, name, email or invitation id.
  ''' </summary>
  Function GetAssignedModules(userIdentifier As String) As List(Of String)
  ''' <summary>
  ''' Async form of GetAssignedModules, taking the same userIdentifier forms.
  ''' </summary>
  Function GetAssignedModulesAsync(userIdentifier As String) As Task(Of List(Of String))
End Interface

End Namespace
