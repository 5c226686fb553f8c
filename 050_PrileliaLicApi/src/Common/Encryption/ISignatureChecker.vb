Imports System.Xml

Namespace Common.Encryption
Public Interface ISignatureChecker

    ''' <summary>
    ''' Overload that takes XML text instead of a parsed XmlDocument.
    ''' </summary>
    Function CheckSignature(xmlStr As String) As Boolean

    ''' <summary>
    ''' Determines if the signature matches the XML (ie. signature matches and XML has not been 
    ''' modified)
    ''' </summary>
    Function CheckSignature(xmlDoc As XmlDocument) As Boolean
End Interface
End Namespace
