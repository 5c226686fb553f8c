' Extends a getter of ActivationDto with XML writes, blocking or awaitable, and a ClearCache call.
Imports Prilelia.Licence.Online.Types

Namespace Common.Storage
Public Interface ILicenceStore
  Inherits IGetStore(Of ActivationDto)

  Sub ClearCache()

  Sub WriteXml(xmlStr As String)

  Function WriteXmlAsync(xmlStr As String) As Task

End Interface
End Namespace
