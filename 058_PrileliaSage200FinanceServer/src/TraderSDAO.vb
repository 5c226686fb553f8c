' Maps a Sage Trader onto a TraderDTO subtype and supplies the lookup lists that trader screens
' pick values from. The generic base copies header, address, credit, contact and status fields,
' then hands off to subclass hooks for attachments, memos and extras, and fills analysis codes and
' spare data last. Subclasses also supply the DTO instance and the entity class name used to look
' up analysis-code labels. TraderSDAO is a separate class that builds code and name lists from
' Sage enums and factories. Its single shared instance is created on first request.
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting
Imports Sage.Accounting.Common
Imports Sage.Accounting.SystemManager
Imports Sage.Accounting.TradeLedger

Namespace Prilelia.Sage200.Finance.Server
    ''' <summary>
    ''' Although TDTO must have a parameterless constructor, the base never calls it; every DTO
    ''' comes from the subclass's CreateDtoInstance.
    ''' </summary>
    Public MustInherit Class TraderBaseSDAO(Of TDTO As {TraderDTO, New})
        Inherits MasterSDAO(Of TDTO)

        Protected MustOverride Function CreateDtoInstance() As TDTO

        Protected MustOverride Sub PopulateAttachment(ByVal trader As Trader, ByVal dto As TraderDTO)
        Protected MustOverride Sub PopulateMemo(ByVal trader As Trader, ByVal dto As TraderDTO)
        Protected MustOverride Sub PopulateExtra(ByVal trader As Trader, ByVal dto As TraderDTO)
        Protected MustOverride ReadOnly Property GetEntityClassName As String

        ''' <summary>
        ''' DirectCast means sageObject must be a Trader; any other type throws rather than
        ''' returning an empty DTO.
        ''' </summary>
        Protected Overrides Function CreateDTOFromSageObject(sageObject As Object, downloadOptions As DownloadOptions) As MasterDTO
            Dim singleTrader As Trader = DirectCast(sageObject, Trader)
            Dim dto As TDTO = CreateDtoInstance()

            dto.AccountReference = singleTrader.Reference
            dto.Name = singleTrader.Name
            dto.ShortName = singleTrader.ShortName
            dto.OnHold = singleTrader.OnHold
            dto.Currency = singleTrader.TradingAccount.Currency.CurrencyISOCode.Code
            dto.CreditLimit = singleTrader.TradingAccount.CreditLimit
            dto.Address1 = singleTrader.MainAddress.AddressLine1
            dto.Address2 = singleTrader.MainAddress.AddressLine2
            dto.Address3 = singleTrader.MainAddress.AddressLine3
            dto.Address4 = singleTrader.MainAddress.AddressLine4
            dto.PostCode = singleTrader.MainAddress.PostCode
            dto.TelephoneCountryCode = singleTrader.MainTelephoneCountryCode
            dto.TelephoneAreaCode = singleTrader.MainTelephoneAreaCode
            dto.TelephoneNumber = singleTrader.MainTelephoneSubscriberNumber
            dto.FaxCountryCode = singleTrader.MainFaxCountryCode
            dto.FaxAreaCode = singleTrader.MainFaxAreaCode
            dto.FaxNumber = singleTrader.MainFaxSubscriberNumber
            dto.Website = singleTrader.MainWebSite
            dto.Balance = singleTrader.TradingAccount.Balance

            ' City, County and CompanyCountryCode only populated if the Segmented Address setting is true
            If SystemSettingFactory.Factory.Fetch().UseSegmentedAddress Then
                dto.City = singleTrader.MainAddress.City
                dto.County = singleTrader.MainAddress.County
                dto.CompanyCountryCode = singleTrader.MainAddress.AddressCountryCode.Code
            End If

            ' The upper bound keeps at most ten contacts: more than ten gives 9, otherwise Count -
            ' 1. Example: 3 contacts run i = 0..2 and fill Contact1 to Contact3, and 14 contacts
            ' fill Contact1 to Contact10. With no contacts the bound is -1 and the loop does not
            ' run.
            For i As Integer = 0 To (If(singleTrader.TraderContacts.Count > 10, 9, singleTrader.TraderContacts.Count - 1))
                Select Case i
                    Case 0
                        ' PopulateContact writes into the ContactDTO objects the DTO already
                        ' holds; it never creates them.
                        PopulateContact(dto.Contact1, singleTrader.TraderContacts(i))
                    Case 1
                        PopulateContact(dto.Contact2, singleTrader.TraderContacts(i))
                    Case 2
                        PopulateContact(dto.Contact3, singleTrader.TraderContacts(i))
                    Case 3
                        PopulateContact(dto.Contact4, singleTrader.TraderContacts(i))
                    Case 4
                        PopulateContact(dto.Contact5, singleTrader.TraderContacts(i))
                    Case 5
                        PopulateContact(dto.Contact6, singleTrader.TraderContacts(i))
                    Case 6
                        PopulateContact(dto.Contact7, singleTrader.TraderContacts(i))
                    Case 7
                        PopulateContact(dto.Contact8, singleTrader.TraderContacts(i))
                    Case 8
                        PopulateContact(dto.Contact9, singleTrader.TraderContacts(i))
                    Case 9
                        PopulateContact(dto.Contact10, singleTrader.TraderContacts(i))
                End Select
            Next

            dto.CountryCode = singleTrader.CountryCode.Code
            dto.DefaultTaxCode = singleTrader.DefaultTaxCode.Name
            dto.TaxNumber = singleTrader.TaxRegistrationCode
            dto.MonthsToKeepTransactions = singleTrader.MonthsToKeepTransactions
            ' Writes into the existing DefaultNominalCode object; its Name and Description come
            ' from the separate nominal-code lookup below.
            dto.DefaultNominalCode.AccountReference = singleTrader.DefaultNominalAccountNumber
            dto.DefaultNominalCode.CostCentre = singleTrader.DefaultNominalCostCentre
            dto.DefaultNominalCode.Department = singleTrader.DefaultNominalDepartment

            ' The lookup uses the trader's DefaultNominalCode. When nothing is found, Name and
            ' Description keep their DTO defaults while the account, cost-centre and department
            ' fields stay set.
            Dim nominalCode As Sage.Accounting.NominalLedger.NominalCode = Sage.Accounting.NominalLedger.NominalCodesFactory.Fetch(singleTrader.DefaultNominalCode)
            If nominalCode IsNot Nothing Then
                dto.DefaultNominalCode.Name = nominalCode.Name
                dto.DefaultNominalCode.Description = nominalCode.Description
            End If

            ' Strips the "TradingAccountType" text from the enum member name, giving the same text
            ' that GetAccountTypes returns as Name for that value.
            dto.AccountType = [Enum].GetName(GetType(EnumTradingAccountType), singleTrader.TradingAccount.TradingAccountType).Replace("TradingAccountType", String.Empty)
            dto.SettlementDiscount = singleTrader.EarlySettlementDiscountPercent
            dto.SettlementDiscountDays = singleTrader.EarlySettlementDiscountDays
            dto.PaymentTerms = singleTrader.PaymentTermsDays
            ' GetDateValue turns the minimum DateTime into Nothing, so unset credit dates reach
            ' the DTO as empty rather than as that sentinel.
            dto.AccountOpenedDate = GetDateValue(singleTrader.CreditInfo.AccountOpened)
            dto.LastCreditReviewDate = GetDateValue(singleTrader.CreditInfo.LastCreditReview)
            dto.NextCreditReviewDate = GetDateValue(singleTrader.CreditInfo.NextCreditReview)
            dto.ApplicationDate = GetDateValue(singleTrader.CreditInfo.ApplicationDate)
            dto.DateReceived = GetDateValue(singleTrader.CreditInfo.DateReceived)

            ' Memo is set here only when a credit memo note exists; otherwise it stays as the DTO
            ' left it.
            If singleTrader.CreditInfo.TraderCreditMemoNote IsNot Nothing Then
                dto.Memo = singleTrader.CreditInfo.TraderCreditMemoNote.Note
            End If

            dto.TradingTerms = singleTrader.CreditInfo.TradingTerms
            dto.CreditReference = singleTrader.CreditInfo.CreditReference
            dto.Bureau = singleTrader.CreditInfo.SYSCreditBureau.Name
            dto.CreditPosition = singleTrader.CreditInfo.SYSCreditPosition.Name
            dto.TermsAgreed = singleTrader.CreditInfo.TermsAgreed
            dto.OrderPriority = singleTrader.OrderPriority
            ' Strips the "PaymentDueFrom" text from the member name, matching the Name values in
            ' GetPaymentBasises.
            dto.PaymentTermBasis = [Enum].GetName(GetType(TraderPaymentDueFromEnum), singleTrader.PaymentTermsBasis).Replace("PaymentDueFrom", String.Empty)

            ' Status fields are read only when SageVersion is above 19; otherwise ActiveStatus and
            ' Reason are left unset. A status key of 0 gives "Active" and any other value gives
            ' "Hidden", the two codes GetActiveStatus offers.
            If (SageVersionProvider.SageVersion > 19) Then
                Dim accountStatus = CInt(singleTrader.TradingAccount.Fields("SYSAccountStatusDbKey").Value)
                dto.ActiveStatus = If(accountStatus = 0, "Active", "Hidden")
                dto.Reason = singleTrader.TradingAccount.Fields("StatusReason").Value.ToString()
            End If

            ' The hooks run after every base field is set, so subclass overrides can read or
            ' overwrite those values. Analysis codes and spare data are filled after the hooks.
            PopulateAttachment(singleTrader, dto)
            PopulateMemo(singleTrader, dto)
            PopulateExtra(singleTrader, dto)
            PopulateAnalysisCodes(singleTrader, dto)
            PopulateSpareData(singleTrader, dto)

            Return dto
        End Function

        Private Sub PopulateSpareData(ByVal trader As Trader, ByVal traderDto As TraderDTO)

            ' Writes into the SpareData object already held by the DTO.
            With traderDto.SpareData
                .SpareBit1 = trader.SpareBool1
                .SpareBit2 = trader.SpareBool2
                .SpareBit3 = trader.SpareBool3
                ' In VB, comparing with Nothing compares with the default DateTime, so a spare
                ' date is copied only when it is set; otherwise the DTO keeps its existing value.
                If trader.SpareDate1 <> Nothing Then
                    .SpareDate1 = trader.SpareDate1
                End If
                If trader.SpareDate2 <> Nothing Then
                    .SpareDate2 = trader.SpareDate2
                End If
                If trader.SpareDate3 <> Nothing Then
                    .SpareDate3 = trader.SpareDate3
                End If
                .SpareNumber1 = trader.SpareNumber1
                .SpareNumber2 = trader.SpareNumber2
                .SpareNumber3 = trader.SpareNumber3
                .SpareText1 = trader.SpareText1
                .SpareText2 = trader.SpareText2
                .SpareText3 = trader.SpareText3
            End With

        End Sub

        ''' <summary>
        ''' Treats DateTime.MinValue as "no date". Example: an unset AccountOpened comes back as
        ''' Nothing, and any other value is returned wrapped unchanged.
        ''' </summary>
        Private Function GetDateValue(ByVal value As DateTime) As Nullable(Of DateTime)
            If value.Equals(DateTime.MinValue) Then
                Return Nothing
            End If
            Return value
        End Function

        Private Sub PopulateAnalysisCodes(ByVal trader As Trader, ByVal traderDTO As TraderDTO)
            With traderDTO.AnalysisCodesDTO
                .AnalysisCode1 = trader.AnalysisCode1
                .AnalysisCode2 = trader.AnalysisCode2
                .AnalysisCode3 = trader.AnalysisCode3
                .AnalysisCode4 = trader.AnalysisCode4
                .AnalysisCode5 = trader.AnalysisCode5
                .AnalysisCode6 = trader.AnalysisCode6
                .AnalysisCode7 = trader.AnalysisCode7
                .AnalysisCode8 = trader.AnalysisCode8
                .AnalysisCode9 = trader.AnalysisCode9
                .AnalysisCode10 = trader.AnalysisCode10
                .AnalysisCode11 = trader.AnalysisCode11
                .AnalysisCode12 = trader.AnalysisCode12
                .AnalysisCode13 = trader.AnalysisCode13
                .AnalysisCode14 = trader.AnalysisCode14
                .AnalysisCode15 = trader.AnalysisCode15
                .AnalysisCode16 = trader.AnalysisCode16
                .AnalysisCode17 = trader.AnalysisCode17
                .AnalysisCode18 = trader.AnalysisCode18
                .AnalysisCode19 = trader.AnalysisCode19
                .AnalysisCode20 = trader.AnalysisCode20
            End With
        End Sub

        ''' <summary>
        ''' Only the first entry of each telephone, mobile, fax, email and website collection is
        ''' copied. An empty collection leaves its fields with their DTO defaults.
        ''' </summary>
        Private Sub PopulateContact(ByVal contactDTO As ContactDTO, ByVal contact As TraderContact)
            contactDTO.Salutation = contact.Salutation.Description
            contactDTO.FirstName = contact.FirstName
            contactDTO.MiddleName = contact.MiddleName
            contactDTO.LastName = contact.LastName
            If contact.Telephones.Count > 0 Then
                contactDTO.TelephoneCountry = contact.Telephones(0).ValueCountryCode
                contactDTO.TelephoneArea = contact.Telephones(0).ValueAreaCode
                contactDTO.TelephoneNumber = contact.Telephones(0).ValueSubscriberNumber
            End If
            If contact.Mobiles.Count > 0 Then
                contactDTO.MobileCountry = contact.Mobiles(0).ValueCountryCode
                contactDTO.MobileArea = contact.Mobiles(0).ValueAreaCode
                contactDTO.MobileNumber = contact.Mobiles(0).ValueSubscriberNumber
            End If
            If contact.Faxes.Count > 0 Then
                contactDTO.FaxCountry = contact.Faxes(0).ValueCountryCode
                contactDTO.FaxArea = contact.Faxes(0).ValueAreaCode
                contactDTO.FaxNumber = contact.Faxes(0).ValueSubscriberNumber
            End If
            If contact.Emails.Count > 0 Then
                contactDTO.Email = contact.Emails(0).Value
            End If
            If contact.Websites.Count > 0 Then
                contactDTO.Website = contact.Websites(0).Value
            End If
            contactDTO.IsDefault = contact.IsDefaultContact

            ' Keeps at most five roles using the same bound rule as the contact loop. Seven roles
            ' fill Role1 to Role5, and none leaves all five untouched.
            For i As Integer = 0 To (If(contact.TraderContactRoles.Count > 5, 4, contact.TraderContactRoles.Count - 1))
                Select Case i
                    Case 0
                        PopulateRole(contactDTO.Role1, contact.TraderContactRoles(i))
                    Case 1
                        PopulateRole(contactDTO.Role2, contact.TraderContactRoles(i))
                    Case 2
                        PopulateRole(contactDTO.Role3, contact.TraderContactRoles(i))
                    Case 3
                        PopulateRole(contactDTO.Role4, contact.TraderContactRoles(i))
                    Case 4
                        PopulateRole(contactDTO.Role5, contact.TraderContactRoles(i))
                End Select
            Next
        End Sub

        Private Sub PopulateRole(ByVal roleDTO As RoleDTO, ByVal role As TraderContactRole)
            roleDTO.Role = role.RoleName
            roleDTO.PreferredContact = role.IsPreferredContact
        End Sub

        ''' <summary>
        ''' Returns one label entry per analysis-code mapping registered for the subclass's entity
        ''' class name, in the collection's own order. When no mapping exists, the list is empty.
        ''' </summary>
        Public Function GetAnalysisCodeLabels() As List(Of AnalysisCodeMappingDTO)
            Dim mappingList As New List(Of AnalysisCodeMappingDTO)

            'For each AnalysisCodeMapping in collection
            Dim analysisCodeMappings As AnalysisCodeMappingCollection = AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(GetEntityClassName)

            For Each analysisCodeMapping As AnalysisCodeMapping In analysisCodeMappings
                mappingList.Add(New AnalysisCodeMappingDTO With {
                    .FriendlyPropertyName = analysisCodeMapping.FriendlyPropertyName,
                    .AnalysisCodePropertyName = analysisCodeMapping.PropertyName})
            Next

            Return mappingList
        End Function

        ''' <summary>
        ''' These fixed codes are the same strings that CreateDTOFromSageObject writes into
        ''' ActiveStatus.
        ''' </summary>
        Public Function GetActiveStatus() As List(Of CodeAndNameDTO)
            Dim statusList As New List(Of CodeAndNameDTO)

            statusList.Add(New CodeAndNameDTO With {
                .Code = "Active",
                .Name = "Active"
                })

            statusList.Add(New CodeAndNameDTO With {
                .Code = "Hidden",
                .Name = "Hidden"
                })

            Return statusList
        End Function

    End Class


    Public Class TraderSDAO
        Inherits SageSDAOBase
        Implements ITraderSDAO

        ''' <summary>
        ''' Backing field for GetInstance; shared across all callers.
        ''' </summary>
        Private Shared _instance As ITraderSDAO

        Public Function GetAccountTypes() As List(Of CodeAndNameDTO) Implements ITraderSDAO.GetAccountTypes
            ' Values are cast to Int32, so each Code is the numeric value as text and each Name is
            ' the member name without "TradingAccountType".
            Dim accountTypes As IEnumerable(Of Int32) = [Enum].GetValues(GetType(EnumTradingAccountType)).Cast(Of Int32)()

            Return accountTypes.Select(Function(value As Int32) New CodeAndNameDTO(value.ToString(), [Enum].GetName(GetType(EnumTradingAccountType), value).Replace("TradingAccountType", String.Empty))) _
                        .ToList()
        End Function

        ''' <summary>
        ''' isSales picks between the roles used for sales contacts and those used for purchase
        ''' contacts. Each entry's Code is the role name, and its Name is "Yes" for the default
        ''' role, otherwise empty.
        ''' </summary>
        Public Function GetRoles(isSales As Boolean) As List(Of CodeAndNameDTO) Implements ITraderSDAO.GetRoles
            Dim traderRoles As List(Of CodeAndNameDTO)
            If (isSales) Then
                traderRoles = SYSTraderContactRolesFactory.Factory.FetchRolesUsedForSalesContacts(False).Cast(Of SYSTraderContactRole).Select(Function(role) New CodeAndNameDTO(role.Role, If(role.IsDefaultRole, "Yes", String.Empty))) _
                        .ToList()
            Else
                traderRoles = SYSTraderContactRolesFactory.Factory.FetchRolesUsedForPurchaseContacts(False).Cast(Of SYSTraderContactRole).Select(Function(role) New CodeAndNameDTO(role.Role, If(role.IsDefaultRole, "Yes", String.Empty))) _
                        .ToList()
            End If
            Return traderRoles
        End Function

        Public Function GetPaymentBasises() As List(Of CodeAndNameDTO) Implements ITraderSDAO.GetPaymentBasises

            ' Casting to Object keeps the boxed enum values, so value.ToString() gives the full
            ' member name rather than a number. Unlike GetAccountTypes, Code here is text and Name
            ' is that text without "PaymentDueFrom".
            Dim paymentBasises As IEnumerable(Of Object) = [Enum].GetValues(GetType(TraderPaymentDueFromEnum)).Cast(Of Object)()

            Return paymentBasises.Select(Function(value As Object) New CodeAndNameDTO(value.ToString(), [Enum].GetName(GetType(TraderPaymentDueFromEnum), value).Replace("PaymentDueFrom", String.Empty))).ToList()
        End Function

        ''' <summary>
        ''' Yields 27 entries: a blank first entry, so no priority can be chosen, then the letters A
        ''' to Z from the character codes 65 to 90, each with an empty Name.
        ''' </summary>
        Public Function GetOrderPriorities() As List(Of CodeAndNameDTO) Implements ITraderSDAO.GetOrderPriorities
            Dim orderPriorities As New List(Of CodeAndNameDTO)

            orderPriorities.Add(New CodeAndNameDTO(String.Empty, String.Empty))

            For i As Integer = 65 To 90
                orderPriorities.Add(New CodeAndNameDTO(Convert.ToChar(i), String.Empty))
            Next

            Return orderPriorities
        End Function

        Public Function GetCreditBureaus() As List(Of BureauDTO) Implements ITraderSDAO.GetCreditBureaus
            ' Enumerates the whole bureau collection and carries each bureau's name, website,
            ' checking URL and default flag.
            Return SYSCreditBureausFactory.Factory.CreateNew().Cast(Of SYSCreditBureau)() _
                .Select(Function(creditBureau) New BureauDTO(creditBureau.Name, creditBureau.WebSite, creditBureau.CheckingURL, creditBureau.IsDefault)) _
                .ToList()
        End Function

        Public Function GetCreditPositions() As List(Of CodeAndNameDTO) Implements ITraderSDAO.GetCreditPositions
            ' Code is the position name, and Name is "Yes" only for the default position, in the
            ' same format as GetRoles.
            Return SYSCreditPositionsFactory.Factory.CreateNew().Cast(Of SYSCreditPosition)() _
                .Select(Function(creditPosition) New CodeAndNameDTO(creditPosition.Name, If(creditPosition.IsDefault, "Yes", String.Empty))) _
                .ToList()
        End Function

        Public Function GetSalutations() As List(Of CodeAndNameDTO) Implements ITraderSDAO.GetSalutations
            Dim salutationsList As New List(Of CodeAndNameDTO)
            Dim salutations As Salutations = SalutationsFactory.Factory.CreateNew()

            ' The isolation level and paging option are set before the collection is enumerated,
            ' so the query runs with them. Null items are skipped, and only each salutation's Code
            ' is returned.
            salutations.IsolationLevel = System.Data.IsolationLevel.ReadUncommitted
            salutations.Query.AllowPaging = Sage.ObjectStore.AllowPagingType.AllowAll

            For Each salutation As Salutation In salutations
                If (salutation IsNot Nothing) Then
                    salutationsList.Add(New CodeAndNameDTO(salutation.Code, String.Empty))
                End If
            Next

            Return salutationsList
        End Function

        ''' <summary>
        ''' Creates the shared TraderSDAO on first read and returns that same instance on every
        ''' later read.
        ''' </summary>
        Public Shared ReadOnly Property GetInstance As ITraderSDAO
            Get
                If _instance Is Nothing Then
                    _instance = New TraderSDAO()
                End If

                Return _instance
            End Get
        End Property
    End Class

End Namespace
