' Validates enterprise licence XML and exposes the ILicenceValidator it holds as InnerValidator.
Imports Prilelia.Lic.Api.Common

Namespace Enterprise

Public Interface IEnterpriseLicenceValidator
  Function IsEnterpiseLicenceXmlValid(licenceXml As String) As Boolean

  ReadOnly Property InnerValidator As ILicenceValidator
End Interface
End Namespace
