Imports System.Xml

Namespace Common.Encryption
''' <summary>
''' Both methods change the document passed in, and ByRef also lets them replace it.
''' </summary>
Public Interface IEncryptor

  ''' <summary>
  ''' Converts all elements to HEX
  ''' </summary>
  Sub Encrypt(ByRef xmlDoc As XmlDocument)
    ''' <summary>
    ''' Converts all elements from HEX to string
    ''' </summary>
  Sub Decrypt(ByRef xmlDoc As XmlDocument)

End Interface
End Namespace
