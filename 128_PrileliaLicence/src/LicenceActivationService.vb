' Checks, installs and reports licence activations for this machine, and builds request codes for
' it. Each public method starts from a LicenceHolder that CreateLicenceHolder loads from
' LicenceStore, so LicenceStore must be set before any of them is called. ValidateActivationCode
' applies the code to a fresh holder and then checks its signature, its expiry and its match with
' this machine's identifiers, throwing on the first failure. OverwriteLicence runs that check and
' only then applies the code again and saves it. GetIdentifiersList gathers local identifiers for
' both the machine check and GetRequestCode.
Imports Prilelia.API.Types.Licence.Standard
Imports Prilelia.Logging
Imports Prilelia.API.Types.Licence
Public NotInheritable Class LicenceActivationService
    Public Property LicenceStore As ILicenceStore
    Private Const DefaultLicMethod As String = "A"

    ''' <summary>
    ''' Create a licence holder for this machine, via the default identifiers.
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateLicenceHolder() As LicenceHolder
        ' The holder is built from the default identifier method and then filled from the stored
        ' licence, so each call reads the store again and gives a separate holder.
        Dim holder As New LicenceHolder(SystemIdentifierMethod.GetSystemIdentifierMethod(DefaultLicMethod))
        LicenceStore.GetLicence(holder)
        Return holder
    End Function

    Private ReadOnly _logger As New Log("Debug")


    ''' <summary>
    ''' Validation runs on its own holder, so the stored licence is only replaced once the code has
    ''' passed every check; any failure throws before SaveLicence.
    ''' </summary>
    Public Sub OverwriteLicence(activationXML As String)
        Dim dto As UserDTO = ValidateActivationCode(activationXML)
        ' The validator's own failures throw first with their own messages; this line only covers
        ' a Nothing user coming back from it.
        If dto Is Nothing Then Throw New Exception("Licence is not valid")

        Dim holder As LicenceHolder = CreateLicenceHolder()
        holder.ApplyActivation(activationXML)
        LicenceStore.SaveLicence(holder)
    End Sub

    Public Function ValidateActivationCode(activationXML As String) _
        As UserDTO


        Dim holder As LicenceHolder
        ' Any error from loading or applying is replaced by one generic message, so the original
        ' exception text is not passed on.
        Try
            holder = CreateLicenceHolder()
            holder.ApplyActivation(activationXML)
        Catch ex As Exception
            Throw New Exception("Please enter an activation code given to you by Prilelia Limited.")
        End Try

        If Not holder.IsSignatureValid() Then
            Throw New Exception("Please enter an activation code given to you by Prilelia Limited.")
        End If

        Dim activation As ActivationHolder = ObjectXMLWCFSerializer(Of Standard.Activation).FromString(holder.LastActivation)

        'Check that the activation has not expired
        Select Case activation.LicenceType
            Case LicenceType.Standard
                Dim typedActivation As Standard.Activation = TryCast(activation, Standard.Activation)
                If Now.Date > typedActivation.ActivationExpiryDate Then
                    Throw New Exception(
                        "This activation code has expired. Please request a new one from Prilelia Limited")
                End If
            Case LicenceType.Enterprise
                Dim typedActivation As Enterprise.Activation = TryCast(activation, Enterprise.Activation)
                If Now.Date > typedActivation.ActivationExpiryDate Then
                    Throw New Exception(
                        "This activation code has expired. Please request a new one from Prilelia Limited")
                End If
        End Select

        Dim u = holder.GetUser()
        'Check that the licence is bound to this machine
        Dim localIdentifiers As List(Of String) = GetIdentifiersList(u.LicenceMethodName)

        ' The count check rejects a subset: 3 local identifiers against 2 in the activation fails
        ' even if both are present locally.
        If localIdentifiers.Count <> u.ComputerHash.Count Then
            _logger.Debug("Licence identifier count does not match with activation code")
            Throw New Exception("The system could not be identified as the one to which this license was issued.")
        End If

        'Then check that all the ids on this machine match up to those in the expecting file
        If u.ComputerHash.Any(Function(item)
                                  Return _
                                      Not _
                                      localIdentifiers.Contains(item)
                              End Function) Then
            _logger.Debug("Licence identifier not found in activation code")
            Throw New Exception("The system could not be identified as the one to which this license was issued.")
        End If

        Return u
    End Function

    ''' <summary>
    ''' Only Standard requests produce a code; Nothing or any other type gives an empty string.
    ''' </summary>
    Public Function GetRequestCode(request As RequestHolder) As String
        If request Is Nothing Then Return ""
        If request.LicenceType <> LicenceType.Standard Then Return ""
        Dim standardRequest = TryCast(request, Standard.Request)
        ' The caller's request object is changed in place: its ComputerHash is replaced with this
        ' machine's identifiers.
        standardRequest.RequestedUserDTO.ComputerHash = GetIdentifiersList(standardRequest.RequestedUserDTO.LicenceMethodName)

        Dim holder As LicenceHolder = CreateLicenceHolder()
        standardRequest.LastActivation = holder.LastActivation

        ' The request, now carrying the stored activation, is serialised and sealed with
        ' LicenceHolder's envelope key.
        Dim envelope As String = ObjectXMLWCFSerializer(Of Standard.Request).CloseEnvelope(standardRequest, LicenceHolder.EnvelopeEncryptionKey)
        Return envelope
    End Function

    ''' <summary>
    ''' The identifiers from every algorithm of the named method are flattened in order into one
    ''' list, and each name and value is logged.
    ''' </summary>
    Private Function GetIdentifiersList(method As String) As List(Of String)
        Dim result As New List(Of String)()

        For Each identifierType In SystemIdentifierMethod.GetSystemIdentifierMethod(method).Algorithms
            For Each sid In identifierType.GetIdentifiers()
                result.Add(sid.Value)
                _logger.Debug(String.Format("Name: {0}, Value:{1}", sid.Name, sid.Value))
            Next
        Next

        Return result
    End Function

    Public Function GetUser() As UserDTO
        Return CreateLicenceHolder().GetUser()
    End Function

    ''' <summary>
    ''' Blank input returns the stored activation; otherwise the XML is applied to a fresh holder
    ''' and read back, without the signature, expiry or machine checks and without saving.
    ''' </summary>
    Public Function GetActivation(licenceActivationXML As String) As Standard.Activation
        If String.IsNullOrWhiteSpace(licenceActivationXML) Then
            Return CreateLicenceHolder().GetActivation()
        Else
            Dim holder As LicenceHolder = CreateLicenceHolder()
            holder.ApplyActivation(licenceActivationXML)

            Dim activation As Standard.Activation = ObjectXMLWCFSerializer(Of Standard.Activation).FromString(
                holder.LastActivation)
            Return activation
        End If
    End Function


    ''' <summary>
    ''' Starts from the stored user, or a new one with the default method when there is none, and
    ''' adds a placeholder entry for each product code that has no licence yet: not authorised, ID
    ''' 0, and a fixed past expiry.
    ''' </summary>
    Public Function GetUser(productCodes As IEnumerable(Of String)) As UserDTO
        Dim user As UserDTO = CreateLicenceHolder().GetUser()
        If user Is Nothing Then
            user = New UserDTO() With {
                .LicenceMethodName = DefaultLicMethod,
                .Licences = New List(Of LicenceInfo)()
            }
        End If

        For Each productCode In productCodes
            ' The loop variable is copied so that the lambda captures this iteration's value.
            Dim _productCode = productCode
            ' Existing entries are left as they are, and a code listed twice gets only one entry,
            ' because the first add makes the second match.
            If user.Licences.Where(Function(l) l.ProductCode = _productCode).Count = 0 Then
                user.Licences.Add(New LicenceInfo _
                    With {
                        .ProductCode = productCode,
                        .LicenceType = LicenceType.Standard,
                        .LicenceID = 0,
                        .ExpiryDate = New Date(2000, 1, 1),
                        .AuthorisedComputer = False
                    })
            End If
        Next
        Return user
    End Function
End Class
