Namespace Common

Public Interface ILicenceValidator

  ''' <summary>
  ''' Checks the XML passed in rather than the stored licence.
  ''' </summary>
  Function IsLicenceXmlValid(licenceXml As String) As Boolean

  ''' <summary>
  ''' Determines if there is a licence that can be accessed
  ''' </summary>
  Function LicenceExists() As Boolean

  ''' <summary>
  ''' Determines if the licence is still valid by checking the activation date
  ''' </summary>
  Function IsExistingLicenceValid() As Boolean
  ''' <summary>
  ''' Async form of IsExistingLicenceValid, which judges by the activation date.
  ''' </summary>
  Function IsExistingLicenceValidAsync() As Task(Of Boolean)
End Interface
End Namespace
