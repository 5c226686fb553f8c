Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Security

''' <summary>
''' ObjectXMLSerializer allows serialize (save) and deserialize (load) to XML files
''' </summary>
''' <typeparam name="T"> the type who you want to serialize/deserialize </typeparam>
''' <remarks>
''' <para>
''' Sample of the serialized XML file, considering that Road is a serializable class
''' <![CDATA[
''' <Road>
'''		<name>12 de Octubre</name>
'''		<direction>East</direction>
'''	</Road>
''' ]]>
''' </para>
''' </remarks> 
Public NotInheritable Class ObjectXMLWCFSerializer(Of T As Class)
    Private Const ActivationDisplayTag As String = "PrileliaActivation"
    Private Const RequestDisplayTag As String = "PrileliaRequest"
    Private Const EncryptedDisplayTag As String = "EncryptedData"
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Loads from a file (standing for a serialized object) to an object using the Document Format
    ''' </summary>
    ''' <param name="path">The file name</param>
    ''' <returns>The typed class representing the object</returns>
    Public Shared Function Load(path As String) As T
        Return LoadFromDocumentFormat(Nothing, path, Nothing)
    End Function
    Public Shared Function FromString(strValue As String) As T
        Return LoadFromString(Nothing, strValue)
    End Function

    ''' <summary>
    ''' Loads from a file (standing for a serialized object) to an object with 
    ''' the possibility of specifying any SerializedFormat for the input file
    ''' </summary>
    ''' <param name="path">The file name</param>
    ''' <param name="serializedFormat">The SerializedFormat value to deserialize the file</param>
    ''' <returns>The typed class representing the object</returns>
    Public Shared Function Load(path As String, serializedFormat As SerializedFormat) As T
        Dim objectToReturn As T = Nothing
        Select Case serializedFormat
            Case SerializedFormat.Binary
                objectToReturn = LoadFromBinaryFormat(path, Nothing)
            Case SerializedFormat.Document
                objectToReturn = LoadFromDocumentFormat(Nothing, path, Nothing)
        End Select
        Return objectToReturn
    End Function
    ''' <summary>
    ''' Loads from a file (standing for a serialized object) to an object with the possibility
    ''' of specifying extra types to serialize, using the Document Format
    ''' </summary>
    ''' <param name="path">The file name</param>
    ''' <param name="extraTypes">The array of extra types</param>
    ''' <returns>The typed class representing the object</returns>
    Public Shared Function Load(path As String, extraTypes As Type()) As T
        Return LoadFromDocumentFormat(extraTypes, path, Nothing)
    End Function
    ''' <summary>
    ''' Loads from a file (standing for a serialized object) to an object using the Document Format
    ''' using an Isolated Storage Folder
    ''' </summary>
    ''' <param name="fileName">The file name</param>
    ''' <param name="isolatedStorageDirectory">The IsolatedStorage folder</param>
    ''' <returns>The typed class representing the object</returns>
    Public Shared Function Load(fileName As String, isolatedStorageDirectory As IsolatedStorageFile) As T
        Return LoadFromDocumentFormat(Nothing, fileName, isolatedStorageDirectory)
    End Function
    ''' <summary>
    ''' Loads from a file (standing for a serialized object) to an object with 
    ''' the possibility of specifying any SerializedFormat for the input file, using an IsolatedStorage Folder
    ''' </summary>
    ''' <param name="fileName">The file name</param>
    ''' <param name="isolatedStorageDirectory">The IsolatedStorage folder</param>
    ''' <param name="serializedFormat">The SerializedFormat value to deserialize the file</param>
    ''' <returns>The typed class representing the object</returns>
    Public Shared Function Load(fileName As String, isolatedStorageDirectory As IsolatedStorageFile, serializedFormat As SerializedFormat) As T
        Dim objectToReturn As T = Nothing
        Select Case serializedFormat
            Case SerializedFormat.Binary
                objectToReturn = LoadFromBinaryFormat(fileName, isolatedStorageDirectory)
            Case SerializedFormat.Document
                objectToReturn = LoadFromDocumentFormat(Nothing, fileName, isolatedStorageDirectory)
        End Select
        Return objectToReturn

    End Function
    ''' <summary>
    ''' Loads from a file (standing for a serialized object) to an object with the possibility
    ''' of specifying extra types to serialize, using the Document Format, using an IsolatedStorage Folder
    ''' </summary>
    ''' <param name="fileName">The file name</param>
    ''' <param name="isolatedStorageDirectory">The IsolatedStorage folder</param>
    ''' <param name="extraTypes">The array of extra types</param>
    ''' <returns>The typed class representing the object</returns>
    Public Shared Function Load(fileName As String, isolatedStorageDirectory As IsolatedStorageFile, extraTypes As Type()) As T
        Return LoadFromDocumentFormat(extraTypes, fileName, isolatedStorageDirectory)

    End Function
    ''' <summary>
    ''' Saves into a file using the Document Format
    ''' </summary>
    ''' <param name="serializableObject">The serializable object to be serialized</param>
    ''' <param name="path">The file name</param>
    Public Shared Sub Save(serializableObject As T, path As String)
        SaveToDocumentFormat(serializableObject, Nothing, path, Nothing)

    End Sub
    Public Shared Function SaveToString(serializableObject As T) As String
        Return SaveToString(serializableObject, Nothing)
    End Function

    ''' <summary>
    ''' Saves into a file with the possibility of specifying a SerializedFormat
    ''' </summary>
    ''' <param name="serializableObject">The serializable object to be serialized</param>
    ''' <param name="path">The file name</param>
    ''' <param name="serializedFormat">The SerializedFormat value to serialize the file</param>
    Public Shared Sub Save(serializableObject As T, path As String, serializedFormat As SerializedFormat)
        Select Case serializedFormat
            Case SerializedFormat.Binary
                SaveToBinaryFormat(serializableObject, path, Nothing)
            Case SerializedFormat.Document
                SaveToDocumentFormat(serializableObject, Nothing, path, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' Saves into a file using the Document Format with the possibility of
    ''' specifying extra types to serialize
    ''' </summary>
    ''' <param name="serializableObject">The serializable object to be serialized</param>
    ''' <param name="path">The file name</param>
    ''' <param name="extraTypes">The array of extra types</param>
    Public Shared Sub Save(serializableObject As T, path As String, extraTypes As Type())
        SaveToDocumentFormat(serializableObject, extraTypes, path, Nothing)
    End Sub

    ''' <summary>
    ''' Saves into a file using the Document Format with the possibility of
    ''' specifying an IsolatedStorage Folder
    ''' </summary>
    ''' <param name="serializableObject">The serializable object to be serialized</param>
    ''' <param name="fileName">The file name</param>
    ''' <param name="isolatedStorageDirectory">The IsolatedStorage folder</param>
    Public Shared Sub Save(serializableObject As T, fileName As String, isolatedStorageDirectory As IsolatedStorageFile)
        SaveToDocumentFormat(serializableObject, Nothing, fileName, isolatedStorageDirectory)
    End Sub

    ''' <summary>
    ''' Saves into a file with the possibility of specifying a SerializedFormat
    ''' with an Isolated Storage Folder
    ''' </summary>
    ''' <param name="serializableObject">The serializable object to be serialized</param>
    ''' <param name="fileName">The file name</param>
    ''' <param name="isolatedStorageDirectory">The IsolatedStorage folder</param>
    ''' <param name="serializedFormat">The SerializedFormat value to serialize the file</param>
    Public Shared Sub Save(serializableObject As T, fileName As String, isolatedStorageDirectory As IsolatedStorageFile, serializedFormat As SerializedFormat)
        Select Case serializedFormat
            Case SerializedFormat.Binary
                SaveToBinaryFormat(serializableObject, fileName, isolatedStorageDirectory)
            Case SerializedFormat.Document
                SaveToDocumentFormat(serializableObject, Nothing, fileName, isolatedStorageDirectory)
        End Select

    End Sub
    ''' <summary>
    ''' Saves into a file using the Document Format with the possibility of
    ''' specifying extra types to serialize with an Isolated Storage Folder
    ''' </summary>
    ''' <param name="serializableObject">The serializable object to be serialized</param>
    ''' <param name="fileName">The file name</param>
    ''' <param name="isolatedStorageDirectory">The IsolatedStorage folder</param>
    ''' <param name="extraTypes">The array of extra types</param>
    Public Shared Sub Save(serializableObject As T, fileName As String, isolatedStorageDirectory As IsolatedStorageFile, extraTypes As Type())
        SaveToDocumentFormat(serializableObject, extraTypes, fileName, isolatedStorageDirectory)
    End Sub

    Private Shared Function CreateFileStream(isolatedStorageFolder As IsolatedStorageFile, path As String) As FileStream
        Dim fileStream As FileStream = Nothing
        If isolatedStorageFolder Is Nothing Then
            fileStream = New FileStream(path, FileMode.OpenOrCreate)
        Else
            fileStream = New IsolatedStorageFileStream(path, FileMode.OpenOrCreate, isolatedStorageFolder)
        End If
        Return fileStream
    End Function

    Private Shared Function LoadFromBinaryFormat(path As String, isolatedStorageFolder As IsolatedStorageFile) As T
        Dim objectToReturn As T = Nothing
        Using fileStream As FileStream = CreateFileStream(isolatedStorageFolder, path)
            Dim binaryFormatter As New BinaryFormatter()
            objectToReturn = TryCast(binaryFormatter.Deserialize(fileStream), T)
        End Using

        Return objectToReturn

    End Function

    Private Shared Function LoadFromString(extraTypes As Type(), stringobject As String) As T
        Dim objectToReturn As T = Nothing
        Using reader As TextReader = New StringReader(stringobject)
            Using xmlReader As XmlReader = New XmlTextReader(reader)
                objectToReturn = TryCast(CreateXmlSerializer(extraTypes).ReadObject(xmlReader), T)
            End Using
        End Using
        Return objectToReturn

    End Function
    Private Shared Function LoadFromDocumentFormat(extraTypes As Type(), path As String, isolatedStorageFolder As IsolatedStorageFile) As T
        Dim objectToReturn As T = Nothing
        Using reader As TextReader = CreateTextReader(isolatedStorageFolder, path)
            Using xmlReader As XmlReader = New XmlTextReader(reader)
                objectToReturn = TryCast(CreateXmlSerializer(extraTypes).ReadObject(xmlReader), T)
            End Using
        End Using
        Return objectToReturn

    End Function

    Private Shared Function CreateTextReader(isolatedStorageFolder As IsolatedStorageFile, path As String) As TextReader
        Dim reader As TextReader = Nothing
        If isolatedStorageFolder Is Nothing Then
            reader = New StreamReader(path)
        Else
            reader = New StreamReader(New IsolatedStorageFileStream(path, FileMode.Open, isolatedStorageFolder))
        End If

        Return reader

    End Function
    Private Shared Function CreateTextWriter(isolatedStorageFolder As IsolatedStorageFile, path As String) As TextWriter
        Dim writer As TextWriter = Nothing
        If isolatedStorageFolder Is Nothing Then
            writer = New StreamWriter(path)
        Else
            writer = New StreamWriter(New IsolatedStorageFileStream(path, FileMode.OpenOrCreate, isolatedStorageFolder))
        End If

        Return writer
    End Function

    Private Shared Function CreateXmlSerializer(extraTypes As Type()) As DataContractSerializer
        Dim objectType As Type = GetType(T)
        Dim serializer As DataContractSerializer = Nothing
        If extraTypes IsNot Nothing Then
            serializer = New DataContractSerializer(objectType, extraTypes)
        Else
            serializer = New DataContractSerializer(objectType)
        End If

        Return serializer
    End Function

    Private Shared Function SaveToString(serializableObject As T, extraTypes As Type()) As String
        Using stringWriter As New StringWriter()
            Using writer As XmlWriter = New XmlTextWriter(stringWriter)
                CreateXmlSerializer(extraTypes).WriteObject(writer, serializableObject)
                Return stringWriter.ToString()
            End Using
        End Using
    End Function
    Private Shared Sub SaveToDocumentFormat(serializableObject As T, extraTypes As Type(), path As String, isolatedStorageFolder As IsolatedStorageFile)
        Using writer As TextWriter = CreateTextWriter(isolatedStorageFolder, path)
            Dim settings As XmlWriterSettings = New XmlWriterSettings()
            settings.Indent = True
            Using xmlWriter As XmlWriter = XmlWriter.Create(writer, settings)
                CreateXmlSerializer(extraTypes).WriteObject(xmlWriter, serializableObject)
            End Using
        End Using
    End Sub

    Private Shared Sub SaveToBinaryFormat(serializableObject As T, path As String, isolatedStorageFolder As IsolatedStorageFile)
        Using fileStream As FileStream = CreateFileStream(isolatedStorageFolder, path)
            Dim binaryFormatter As New BinaryFormatter()
            binaryFormatter.Serialize(fileStream, serializableObject)
        End Using
    End Sub

    Public Shared Function OpenEnvelope(xmlString As String, encryptionKey As String) As String
        xmlString = xmlString.Replace(ActivationDisplayTag, EncryptedDisplayTag).Replace(RequestDisplayTag, EncryptedDisplayTag)

        Return DecryptToXML(xmlString, encryptionKey)
    End Function

    Private Shared Function DecryptToXML(encryptedString As String, encryptionKey As String) As String
        Dim encAlgorithm As SymmetricAlgorithm = New RijndaelManaged() With {
            .Key = Convert.FromBase64String(encryptionKey)
        }
        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(encryptedString)
        Decrypt(xmlDoc, encAlgorithm)
        If encAlgorithm IsNot Nothing Then
            encAlgorithm.Clear()
        End If
        Return xmlDoc.InnerXml
    End Function

    Public Shared Function CheckSignature(xmlString As String, signatureKey As String) As Boolean
        Dim isVerified As Boolean = False
        Try
            If String.IsNullOrWhiteSpace(xmlString) Then
                Return False
            End If
            Dim xmlDoc As New XmlDocument()
            xmlDoc.LoadXml(xmlString)
            Using key As New RSACryptoServiceProvider(2048)
                key.FromXmlString(signatureKey)
                key.PersistKeyInCsp = False
                isVerified = VerifySignature(xmlDoc.DocumentElement, key)
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return isVerified
    End Function

    Public Shared Function CloseEnvelope(serializableObject As T, encryptionKey As String, Optional signatureKey As String = Nothing) As String
        Dim xmlString As String = SaveToString(serializableObject)
        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(xmlString)
        Dim displayTag As String = Nothing
        If Not String.IsNullOrWhiteSpace(signatureKey) Then
            displayTag = ActivationDisplayTag
            Using key As New RSACryptoServiceProvider(2048)
                key.FromXmlString(signatureKey)
                key.PersistKeyInCsp = False
                SignXml(xmlDoc, key)

            End Using
        Else
            displayTag = RequestDisplayTag
        End If

        Dim encAlgorithm As SymmetricAlgorithm = New RijndaelManaged() With {
          .Key = Convert.FromBase64String(encryptionKey)
      }
        Encrypt(xmlDoc, encAlgorithm)
        If encAlgorithm IsNot Nothing Then
            encAlgorithm.Clear()
        End If

        Return xmlDoc.InnerXml.Replace(EncryptedDisplayTag, displayTag)


    End Function

    Private Shared Sub SignXml(xmlDoc As XmlDocument, key As RSA)

        ' Check arguments.
        If xmlDoc Is Nothing Then
            Throw New ArgumentException("xmlDoc")
        End If
        If key Is Nothing Then
            Throw New ArgumentException("Key")
        End If

        ' Create a SignedXml object.
        Dim signedXml As New SignedXml(xmlDoc) With {
            .SigningKey = key
        }

        ' Create a reference to be signed.
        Dim reference As New Reference()
        reference.Uri = ""

        ' Add an enveloped transformation to the reference.

        Dim env As New XmlDsigEnvelopedSignatureTransform()
        reference.AddTransform(env)

        ' Add the reference to the SignedXml object.
        signedXml.AddReference(reference)

        ' Compute the signature.
        signedXml.ComputeSignature()

        ' Get the XML representation of the signature and save
        ' it to an XmlElement object.
        Dim xmlDigitalSignature As XmlElement = signedXml.GetXml()

        ' Append the element to the XML document.
        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmlDigitalSignature, True))

    End Sub 'SignXml

    Private Shared Sub Encrypt(Doc As XmlDocument, Key As SymmetricAlgorithm)
        ' Check the arguments.  
        If Doc Is Nothing Then
            Throw New ArgumentNullException("No doc")
        End If
        If Key Is Nothing Then
            Throw New ArgumentNullException("No key")
        End If

        Dim elementToEncrypt As XmlElement = Doc.DocumentElement

        ' Throw an XmlException if the element was not found.
        If elementToEncrypt Is Nothing Then
            Throw New XmlException("The specified element was not found")
        End If

        '////////////////////////////////////////////////
        ' Create a new EncryptedXml object.
        '////////////////////////////////////////////////
        Dim exml As New EncryptedXml()

        '////////////////////////////////////////////////
        ' Encrypt the element using the symmetric key.
        '////////////////////////////////////////////////
        Dim encryptedElement As Byte() = exml.EncryptData(elementToEncrypt, Key, False)

        '////////////////////////////////////////////////
        ' Construct an EncryptedData object and populate
        ' it with the desired encryption information.
        '////////////////////////////////////////////////

        Dim edElement As New EncryptedData()
        edElement.Type = EncryptedXml.XmlEncElementUrl


        ' Create an EncryptionMethod element so that the 
        ' receiver knows which algorithm to use for decryption.
        ' Determine what kind of algorithm is being used and
        ' supply the appropriate URL to the EncryptionMethod element.

        Dim encryptionMethod As String = Nothing

        If TypeOf Key Is TripleDES Then
            encryptionMethod = EncryptedXml.XmlEncTripleDESUrl
        ElseIf TypeOf Key Is DES Then
            encryptionMethod = EncryptedXml.XmlEncDESUrl
        End If
        If TypeOf Key Is Rijndael Then
            Select Case Key.KeySize
                Case 128
                    encryptionMethod = EncryptedXml.XmlEncAES128Url
                    Exit Select
                Case 192
                    encryptionMethod = EncryptedXml.XmlEncAES192Url
                    Exit Select
                Case 256
                    encryptionMethod = EncryptedXml.XmlEncAES256Url
                    Exit Select
            End Select
        Else
            ' Throw an exception if the transform is not in the previous categories
            Throw New CryptographicException("The specified algorithm is not supported for XML Encryption.")
        End If

        edElement.EncryptionMethod = New EncryptionMethod(encryptionMethod)

        ' Add the encrypted element data to the 
        ' EncryptedData object.
        edElement.CipherData.CipherValue = encryptedElement

        '////////////////////////////////////////////////////
        ' Replace the element from the original XmlDocument
        ' object with the EncryptedData element.
        '////////////////////////////////////////////////////
        EncryptedXml.ReplaceElement(elementToEncrypt, edElement, False)

    End Sub 'Encrypt


    Private Shared Sub Decrypt(Doc As XmlDocument, Alg As SymmetricAlgorithm)
        ' Check the arguments.  
        If Doc Is Nothing Then
            Throw New ArgumentNullException("Doc")
        End If
        If Alg Is Nothing Then
            Throw New ArgumentNullException("Alg")
        End If

        ' Find the EncryptedData element in the XmlDocument.
        Dim encryptedElement As XmlElement = DirectCast(Doc.GetElementsByTagName(EncryptedDisplayTag)(0), XmlElement)

        ' If the EncryptedData element was not found, throw an exception.
        If encryptedElement Is Nothing Then
            Throw New XmlException("The EncryptedData element was not found.")
        End If

        ' Create an EncryptedData object and populate it.
        Dim edElement As New EncryptedData()
        edElement.LoadXml(encryptedElement)

        ' Create a new EncryptedXml object.
        Dim exml As New EncryptedXml()


        ' Decrypt the element using the symmetric key.
        Dim rgbOutput As Byte() = exml.DecryptData(edElement, Alg)

        ' Replace the encryptedData element with the plaintext XML element.
        exml.ReplaceData(encryptedElement, rgbOutput)
    End Sub 'Decrypt

    Private Shared Function VerifySignature(xmlElt As XmlElement, key As RSA) As Boolean
        ' Check arguments.
        If xmlElt Is Nothing Then
            Throw New ArgumentException("xmlElt")
        End If
        If key Is Nothing Then
            Throw New ArgumentException("Key")
        End If

        ' Create a new SignedXml object and pass it
        ' the XML element passed to this method.
        Dim signedXml As New SignedXml(xmlElt)

        ' Find the Signature node and create a new
        ' XmlNodeList object.
        Dim nodeList As XmlNodeList = xmlElt.GetElementsByTagName("Signature")

        ' Throw an exception if no signature was found.
        If nodeList.Count <= 0 Then
            Throw New CryptographicException("Verification failed: No Signature was found in the document.")
        End If

        ' This example only supports one signature for
        ' the entire XML document.  Throw an exception 
        ' if more than one signature was found.
        If nodeList.Count >= 2 Then
            Throw New CryptographicException("Verification failed: More that one signature was found for the document.")
        End If

        ' Load the first <signature> node.  
        signedXml.LoadXml(DirectCast(nodeList(0), XmlElement))

        ' Check the signature and return the result.
        Return signedXml.CheckSignature(key)
    End Function 'VerifySignature


End Class
