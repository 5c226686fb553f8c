' Builds the Excel column metadata for trader records of type T. It first declares display groups,
' then adds one field per trader property in order: account, trading, analysis codes, payment,
' credit, memos, spare fields, and contacts with their roles. Every browse, service and flag comes
' from the public properties, so they must be assigned before DefineModuleMetadata runs. Most
' field names are dotted member paths taken from lambda expressions; PropertyName does this for
' the memo and contact fields. CombinedMetaData is a separate step that opens the connection and
' appends custom fields read from the metadata source. Derived classes supply the account browse
' through CreateBrowseAccount.
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Sage200.Shared.Core
Imports Prilelia.Sage200.Finance.Server.Types
Imports System.Linq.Expressions

Namespace Prilelia.Excelerator.Sage200.Finance

''' <summary>
''' Generic over any TraderDTO subtype, so the same layout serves every trader kind. GetType(T).Name
''' is the first segment of each generated memo, contact and role field name.
''' </summary>
Public MustInherit Class TraderExcelMetadataSource(Of T As TraderDTO)
    Inherits MasterExcelMetadataSource(Of T)

#Region "Properties"
    ''' <summary>
    ''' Each browse below is handed to the fields that use it by reading the property at definition
    ''' time. A browse assigned after DefineModuleMetadata has run does not reach fields that were
    ''' already built.
    ''' </summary>
    Public Property AccountReferenceBrowse As IBrowse
    Public Property AccountTypesBrowse As IBrowse
    Public Property CostCentresBrowse As IBrowse
    Public Property CountryCodesBrowse As IBrowse
    Public Property CreditBureausBrowse As IBrowse
    Public Property CreditPositionsBrowse As IBrowse
    Public Property CurrenciesBrowse As IBrowse
    Public Property DepartmentsBrowse As IBrowse
    Public Property NominalAccountsBrowse As IBrowse
    Public Property OrderPrioritiesBrowse As IBrowse
    Public Property RolesBrowse As IBrowse
    Public Property SalutationsBrowse As IBrowse
    Public Property TaxCodesBrowse As IBrowse
    Public Property DateBrowse As IBrowse
    Public Property AnalysisCodesBrowse As IBrowse
    Public Property PaymentTermsBasisesBrowse As IBrowse
    Public Property ActiveStatusBrowse As IBrowse
    Public Property YesNoBrowse As IBrowse
    ''' <summary>
    ''' CombinedMetaData overwrites this loader's CustomFields with whatever the metadata source
    ''' returns.
    ''' </summary>
    Public Property CustomFieldsLoader As ICustomFieldsLoader
    Public Property MetaDataSource As Global.Prilelia.API.Types.Interfaces.IMetaDataSource
    Public Property ConnectionProvider As Global.Prilelia.Sage200.Types.Interfaces.IConnectionProvider
    ''' <summary>
    ''' Copied into DefaultBlankRangeExists and into the BlankRangeExists of many individual fields,
    ''' including every memo, contact and role field.
    ''' </summary>
    Public Property BlankRangesExist As Boolean
    ''' <summary>
    ''' Dereferenced without a check in DefineModuleMetadata to add the spare fields, so it must be
    ''' set first.
    ''' </summary>
    Public Property SpareExcelMetaDataSource As SpareExcelMetadataSource
    ''' <summary>
    ''' GetSageVersion decides whether ActiveStatus and Reason are defined; it is called on every
    ''' definition run.
    ''' </summary>
    Public Property TraderAPI As Global.Prilelia.Sage200.Finance.Types.ITraderAPI(Of T)
#End Region

    ''' <summary>
    ''' Group headings are registered before any field refers to them by name. The third
    ''' ExcelDisplayGroup argument names a parent group. Fields are then added through the With
    ''' block, and each chained assignment configures the field that Add just returned.
    ''' </summary>
    Protected Overrides Sub DefineModuleMetadata(metaData As ExcelBasicMetaData)

        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Account", "Company Details"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Contacts", "Contacts"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Trading", "Trading"))
        ' Trading Details and Analysis Codes are child groups of Trading; Credit Review and Credit
        ' Terms are children of Credit.
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Trading Details", "Trading Details", "Trading"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Analysis Codes", "Analysis Codes", "Trading"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Payment", "Payment"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Credit", "Credit"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Credit Review", "Credit Review", "Credit"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Credit Terms", "Credit Terms", "Credit"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Attachments", "Attachments"))
        metaData.GroupHeadingsList.Add(New ExcelDisplayGroup("Memo", "Memos"))

        With metaData.MetaDataFields
            'Account Details Tab
            With .Add(Of T)(Function(x) x.AccountReference, HeadDetailInd.Detail, "Account")
                ' A lambda rather than a stored browse, so CreateBrowseAccount from the derived
                ' class is called each time the field asks for its browse, not now.
                .BrowseObjectFunc = Function() CreateBrowseAccount()
                .IsMandatory = True
                .AddDownloadOnly = False
                .SpecialProperties = ExcelSpecialProperties.Key
            End With
            .Add(Of T)(Function(x) x.Name, HeadDetailInd.Detail, "Account").BrowseObjectFunc = Function() CreateBrowseAccount()
            .Add(Of T)(Function(x) x.ShortName, HeadDetailInd.Detail, "Account").BrowseObjectFunc = Function() CreateBrowseAccount()
            ' Unlike the account fields, this captures the current YesNoBrowse value; if the
            ' property is still Nothing, the field keeps Nothing.
            .Add(Of T)(Function(x) x.OnHold, HeadDetailInd.Detail, "Account").BrowseObject = YesNoBrowse
            .Add(Of T)(Function(x) x.CreditLimit, HeadDetailInd.Detail, "Account").Description = "Credit Limit"
            .Add(Of T)(Function(x) x.Currency, HeadDetailInd.Detail, "Account").BrowseObject = CurrenciesBrowse

            ' The default is switched to the BlankRangesExist flag for the address, telephone,
            ' fax, website and balance block. It goes back to False right after Balance, so the
            ' fields that follow do not pick it up unless it is set again.
            .DefaultBlankRangeExists = BlankRangesExist
            .Add(Of T)(Function(x) x.Address1, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.Address2, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.Address3, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.Address4, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.PostCode, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.City, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.County, HeadDetailInd.Detail, "Account")
            With .Add(Of T)(Function(x) x.CompanyCountryCode, HeadDetailInd.Detail, "Account")
                .BrowseObject = CountryCodesBrowse
                .Description = "Company Country Code"
            End With
            .Add(Of T)(Function(x) x.TelephoneCountryCode, HeadDetailInd.Detail, "Account").Description = "Tel. Country Code"

            .Add(Of T)(Function(x) x.TelephoneAreaCode, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.TelephoneNumber, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.FaxCountryCode, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.FaxAreaCode, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.FaxNumber, HeadDetailInd.Detail, "Account")
            .Add(Of T)(Function(x) x.Website, HeadDetailInd.Detail, "Account")

            ' Balance is read-only: it can be shown but is marked so it is not written back.
            .Add(Of T)(Function(x) x.Balance, HeadDetailInd.Detail, "Account").SpecialProperties = ExcelSpecialProperties.ReadOnly
            .DefaultBlankRangeExists = False

            ' Strictly greater than 19: version 19 omits ActiveStatus and Reason, and version 20
            ' includes both.
            If TraderAPI.GetSageVersion > 19 Then
                .Add(Of T)(Function(x) x.ActiveStatus, HeadDetailInd.Detail, "Account").BrowseObject = ActiveStatusBrowse
                .Add(Of T)(Function(x) x.Reason, HeadDetailInd.Detail, "Account")
            End If

            'trading tab
            .Add(Of T)(Function(x) x.CountryCode, HeadDetailInd.Detail, "Trading Details").BrowseObject = CountryCodesBrowse
            With .Add(Of T)(Function(x) x.DefaultTaxCode, HeadDetailInd.Detail, "Trading Details")
                .BrowseObject = TaxCodesBrowse
                ' The tooltip asks for the tax code's short text description rather than a code,
                ' matching the TaxCodesBrowse values.
                .Tooltip = "This should be the short text description of the tax code e.g.'Exempt'"
            End With
            ' Only the sheet heading is renamed; the field is still bound to TaxNumber.
            .Add(Of T)(Function(x) x.TaxNumber, HeadDetailInd.Detail, "Trading Details").RangeHeading = "VAT number"
            .Add(Of T)(Function(x) x.MonthsToKeepTransactions, HeadDetailInd.Detail, "Trading Details")

            'Trading Details
            .Add(Of T)(Function(x) x.OrderPriority, HeadDetailInd.Detail, "Trading Details").BrowseObject = OrderPrioritiesBrowse
            ' Looks the just-added field up again by its member and forces BlankRangeExists on,
            ' whatever BlankRangesExist is set to.
            .Item(Of T)(Function(x) x.OrderPriority).BlankRangeExists = True


            ' A nested member path, so the field maps to the AccountReference inside
            ' DefaultNominalCode. It also takes the BlankRangesExist flag directly, because the
            ' default is False at this point.
            With .Add(Of T)(Function(x) x.DefaultNominalCode.AccountReference, HeadDetailInd.Detail, "Trading")
                .BrowseObject = NominalAccountsBrowse
                .BlankRangeExists = BlankRangesExist
            End With

            .Add(Of T)(Function(x) x.DefaultNominalCode.CostCentre, HeadDetailInd.Detail, "Trading").BrowseObject = CostCentresBrowse
            .Add(Of T)(Function(x) x.DefaultNominalCode.Department, HeadDetailInd.Detail, "Trading").BrowseObject = DepartmentsBrowse
            ' The nominal name is read-only and derives from the nominal account chosen above it.
            .Add(Of T)(Function(x) x.DefaultNominalCode.Name, HeadDetailInd.Detail, "Trading").SpecialProperties = ExcelSpecialProperties.ReadOnly
            ' Switches the default back to the flag for the twenty analysis code fields that
            ' follow, which all share AnalysisCodesBrowse. The default is reset to False before
            ' the payment fields.
            .DefaultBlankRangeExists = BlankRangesExist

            'analysis codes
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode1, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode2, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode3, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode4, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode5, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode6, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode7, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode8, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode9, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode10, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode11, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode12, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode13, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode14, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode15, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode16, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode17, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode18, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode19, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse
            .Add(Of T)(Function(x) x.AnalysisCodesDTO.AnalysisCode20, HeadDetailInd.Detail, "Analysis Codes").BrowseObject = AnalysisCodesBrowse

            'Payment
            .DefaultBlankRangeExists = False
            ' The payment, credit review and credit terms fields are added while the default is
            ' False, so they take no blank range unless set one by one, as Memo is.
            .Add(Of T)(Function(x) x.AccountType, HeadDetailInd.Detail, "Payment").BrowseObject = AccountTypesBrowse
            ' Settlement discount is the only field here with an explicit DecimalPlaces setting,
            ' fixed at 2.
            .Add(Of T)(Function(x) x.SettlementDiscount, HeadDetailInd.Detail, "Payment").DecimalPlaces = 2
            .Add(Of T)(Function(x) x.SettlementDiscountDays, HeadDetailInd.Detail, "Payment")
            .Add(Of T)(Function(x) x.PaymentTerms, HeadDetailInd.Detail, "Payment")
            .Add(Of T)(Function(x) x.PaymentTermBasis, HeadDetailInd.Detail, "Payment").BrowseObject = PaymentTermsBasisesBrowse

            'credit review groups
            .Add(Of T)(Function(x) x.AccountOpenedDate, HeadDetailInd.Detail, "Credit Review").BrowseObject = DateBrowse
            .Add(Of T)(Function(x) x.LastCreditReviewDate, HeadDetailInd.Detail, "Credit Review").BrowseObject = DateBrowse
            .Add(Of T)(Function(x) x.NextCreditReviewDate, HeadDetailInd.Detail, "Credit Review").BrowseObject = DateBrowse
            .Add(Of T)(Function(x) x.ApplicationDate, HeadDetailInd.Detail, "Credit Review").BrowseObject = DateBrowse
            .Add(Of T)(Function(x) x.DateReceived, HeadDetailInd.Detail, "Credit Review").BrowseObject = DateBrowse


            ' This single Memo field sits under Credit Review and is separate from the ten
            ' numbered memo groups below. It allows new lines and copies the BlankRangesExist
            ' flag.
            With .Add(Of T)(Function(x) x.Memo, HeadDetailInd.Detail, "Credit Review")
                .BlankRangeExists = BlankRangesExist
                .AllowNewLineCharacters = True
            End With

            'Credit
            .Add(Of T)(Function(x) x.TradingTerms, HeadDetailInd.Detail, "Credit Terms")
            .Add(Of T)(Function(x) x.CreditReference, HeadDetailInd.Detail, "Credit Terms")
            .Add(Of T)(Function(x) x.Bureau, HeadDetailInd.Detail, "Credit Terms").BrowseObject = CreditBureausBrowse
            .Add(Of T)(Function(x) x.CreditPosition, HeadDetailInd.Detail, "Credit Terms").BrowseObject = CreditPositionsBrowse
            .Add(Of T)(Function(x) x.TermsAgreed, HeadDetailInd.Detail, "Credit Terms")

            'Memos
            For i As Integer = 1 To 10
                ' Creates ten groups, Memo1 to Memo10, under the Memo parent, and gives each a
                ' Text and a LastUpdated field. The calls use metaData directly, so the enclosing
                ' With has no effect on them.
                CreateMemoGroup(metaData.GroupHeadingsList, "Memo" & i, "Memo " & i, "Memo")
                AddMemoMetaData(metaData, i)
            Next

        End With

        'Spare fields
        SpareExcelMetaDataSource.AddSpareMetadata(Of T)(metaData, HeadDetailInd.Detail)

        'Contacts
        For i As Integer = 1 To 10
            ' Each pass adds one contact group with five role subgroups (6 groups) and then 26
            ' fields: 16 contact fields plus 2 for each of 5 roles. Ten passes give 60 groups and
            ' 260 fields.
            CreateContactGroup(metaData.GroupHeadingsList, "Contact" & i, "Contact " & i, "Contacts")
            AddContactMetaData(metaData, i)
        Next

        ' KeyRange is the full property name of AccountReference, the same member marked Key at
        ' the top.
        metaData.KeyRange = Utils.GetFullPropertyName(Of T)(Function(x) x.AccountReference)
    End Sub

    ''' <summary>
    ''' For index 3 this adds "&lt;TypeName&gt;.Memo3.Text" and
    ''' "&lt;TypeName&gt;.Memo3.LastUpdated", headed "Text(M3)" and "LastUpdated(M3)".
    ''' </summary>
    Private Sub AddMemoMetaData(ByVal metadata As ExcelBasicMetaData, ByVal index As Integer)
        With metadata.MetaDataFields
            .Add(CreateMemoExcelBasicMetaDataField(PropertyName.For(Of Memo)(Function(x) x.Text), index, Nothing))
            .Add(CreateMemoExcelBasicMetaDataField(PropertyName.For(Of Memo)(Function(x) x.LastUpdated), index, Nothing))
        End With
    End Sub

    ''' <summary>
    ''' Field names follow "&lt;TypeName&gt;.Contact&lt;n&gt;.&lt;Property&gt;", so FirstName of
    ''' contact 2 becomes "&lt;TypeName&gt;.Contact2.FirstName", headed "FirstName(C2)". Salutation
    ''' is the only contact field here that has a browse.
    ''' </summary>
    Private Sub AddContactMetaData(ByVal metadata As ExcelBasicMetaData, ByVal index As Integer)
        With metadata.MetaDataFields
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.FirstName), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.Salutation), index, SalutationsBrowse))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.MiddleName), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.LastName), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.TelephoneCountry), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.TelephoneArea), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.TelephoneNumber), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.MobileCountry), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.MobileArea), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.MobileNumber), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.FaxCountry), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.FaxArea), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.FaxNumber), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.Email), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.Website), index, Nothing))
            .Add(CreateExcelBasicMetaDataField(PropertyName.For(Of ContactDTO)(Function(x) x.IsDefault), index, Nothing))

            ' Five role slots per contact, each with a Role and a PreferredContact field. For
            ' contact 2, role 4 the Role field is "<TypeName>.Contact2.Role4.Role", headed
            ' "Role4(Contact2)". Every PreferredContact field shares the heading "Pref role?".
            For i As Integer = 1 To 5
                .Add(CreateRoleExcelBasicMetaDataField(PropertyName.For(Of RoleDTO)(Function(x) x.Role), index, i, RolesBrowse, String.Format("{0}({1})", "Role" & i, "Contact" & index)))
                .Add(CreateRoleExcelBasicMetaDataField(PropertyName.For(Of RoleDTO)(Function(x) x.PreferredContact), index, i, Nothing, "Pref role?"))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Opens the connection before asking the metadata source for its definition. If the result is
    ''' not a CombinedMetaDataDefinition, nothing is changed, and the loader's CustomFields keeps
    ''' its old value.
    ''' </summary>
    Protected Sub CombinedMetaData(excelBasicMetaData As ExcelBasicMetaData)

        ConnectionProvider.OpenConnection()

        Dim metaDataDef = TryCast(MetaDataSource.GetMetaData(), Global.Prilelia.Sage200.Types.CombinedMetaDataDefinition)
        If metaDataDef IsNot Nothing Then
            ' Assigned even when the list is empty or Nothing, so an earlier custom field list is
            ' replaced.
            CustomFieldsLoader.CustomFields = metaDataDef.CustomFields
            ' The Custom Fields group is added only when there is at least one field, so an empty
            ' list adds no group.
            If CustomFieldsLoader.CustomFields IsNot Nothing AndAlso CustomFieldsLoader.CustomFields.Count > 0 Then
                excelBasicMetaData.GroupHeadingsList.Add(New ExcelDisplayGroup("CustomFields", "Custom Fields"))

                For Each cf In CustomFieldsLoader.CustomFields
                    ' The field name is "<DTOType>.<Name>", and its header/detail role comes from
                    ' PartOf through GetHeaderDetail.
                    Dim cfBasicMetaData = New ExcelBasicMetaDataField(cf.DTOType & "." & cf.Name, GetHeaderDetail(cf.PartOf), cf.Description, "CustomFields")
                    ' When the description is Nothing or empty, the heading falls back to the
                    ' field name.
                    cfBasicMetaData.RangeHeading = If((String.IsNullOrEmpty(cf.Description)), cf.Name, cf.Description)
                    excelBasicMetaData.MetaDataFields.Add(cfBasicMetaData)
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the server's PartOf to HeadDetailInd: HeaderOnly becomes Header, Detail and None keep
    ''' their names, and any other value becomes UnKnown.
    ''' </summary>
    Private Function GetHeaderDetail(value As Global.Prilelia.Sage200.Server.Types.PartOf) As HeadDetailInd
        Select Case value
            Case Global.Prilelia.Sage200.Server.Types.PartOf.Detail
                Return HeadDetailInd.Detail
            Case Global.Prilelia.Sage200.Server.Types.PartOf.None
                Return HeadDetailInd.None
            Case Global.Prilelia.Sage200.Server.Types.PartOf.HeaderOnly
                Return HeadDetailInd.Header
            Case Else
                Return HeadDetailInd.UnKnown
        End Select
    End Function

#Region "Private Functions"

    ''' <summary>
    ''' Contact fields are header-level, grouped as "Contact&lt;n&gt;", and take the
    ''' BlankRangesExist flag. The heading is the bare property name plus "C&lt;n&gt;" in brackets.
    ''' </summary>
    Private Function CreateExcelBasicMetaDataField(propertyName As String, index As Integer, browseObject As IBrowse) As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(GetType(T).Name & ".Contact" & index & "." & propertyName) With {
            .DisplayGroup = "Contact" & index, .HeaderDetailIndicator = HeadDetailInd.Header, .BrowseObject = browseObject, .BlankRangeExists = BlankRangesExist,
            .RangeHeading = String.Format("{0}({1})", propertyName, "C" & index)
        }
    End Function

    ''' <summary>
    ''' Same pattern as the contact fields, with the group "Memo&lt;n&gt;", the heading suffix
    ''' "M&lt;n&gt;", and new lines allowed.
    ''' </summary>
    Private Function CreateMemoExcelBasicMetaDataField(propertyName As String, index As Integer, browseObject As IBrowse) As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(GetType(T).Name & ".Memo" & index & "." & propertyName) With {
            .DisplayGroup = "Memo" & index, .AllowNewLineCharacters = True, .HeaderDetailIndicator = HeadDetailInd.Header, .BrowseObject = browseObject, .BlankRangeExists = BlankRangesExist,
            .RangeHeading = String.Format("{0}({1})", propertyName, "M" & index)
        }
    End Function

    ''' <summary>
    ''' The DisplayGroup "Contact&lt;c&gt;Role&lt;r&gt;" must match the subgroup names built in
    ''' CreateContactGroup. Otherwise role fields point at a group that does not exist.
    ''' </summary>
    Private Function CreateRoleExcelBasicMetaDataField(propertyName As String, contactIndex As Integer, roleIndex As Integer, browseObject As IBrowse, rangeHeading As String) As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(String.Format("{0}.{1}.{2}.{3}", GetType(T).Name, "Contact" & contactIndex, "Role" & roleIndex, propertyName)) With {
            .DisplayGroup = "Contact" & contactIndex & "Role" & roleIndex, .HeaderDetailIndicator = HeadDetailInd.Header, .BrowseObject = browseObject, .BlankRangeExists = BlankRangesExist,
            .RangeHeading = rangeHeading
        }
    End Function

    Private Function CreateMemoAndAttachmentExcelBasicMetaData(propertyName As String, groupName As String) As ExcelBasicMetaDataField
        Return New ExcelBasicMetaDataField(GetType(T).Name & "." & propertyName) With {.DisplayGroup = groupName, .HeaderDetailIndicator = HeadDetailInd.Header, .BlankRangeExists = BlankRangesExist}
    End Function

    Private Sub CreateMemoGroup(metaDataList As ExcelDisplayGroupList, name As String, description As String, parent As String)
        metaDataList.Add(New ExcelDisplayGroup(name, description, parent))
    End Sub

    ''' <summary>
    ''' Subgroup names are the contact group name plus "Role1" to "Role5", with that contact group
    ''' as parent. That matches the DisplayGroup that CreateRoleExcelBasicMetaDataField builds.
    ''' </summary>
    Private Sub CreateContactGroup(metaDataList As ExcelDisplayGroupList, name As String, description As String, parent As String)
        metaDataList.Add(New ExcelDisplayGroup(name, description, parent))
        metaDataList.Add(New ExcelDisplayGroup(name & "Role1", "Role 1", name))
        metaDataList.Add(New ExcelDisplayGroup(name & "Role2", "Role 2", name))
        metaDataList.Add(New ExcelDisplayGroup(name & "Role3", "Role 3", name))
        metaDataList.Add(New ExcelDisplayGroup(name & "Role4", "Role 4", name))
        metaDataList.Add(New ExcelDisplayGroup(name & "Role5", "Role 5", name))
    End Sub
#End Region

#Region "Method Overrides"
    Protected MustOverride Function CreateBrowseAccount() As IBrowse
#End Region

    ''' <summary>
    ''' Turns a lambda such as Function(x) x.FirstName into the member path string "FirstName",
    ''' without string literals.
    ''' </summary>
    Friend Class PropertyName
        ''' <summary>
        ''' The lambda returns Object, so a value-typed member arrives wrapped in a Convert node.
        ''' GetMemberName unwraps it.
        ''' </summary>
        Public Shared Function [For](Of tdto)(expression As Expression(Of Func(Of tdto, Object))) As String
            Return PropertyName.GetMemberName(expression.Body)
        End Function

        ''' <summary>
        ''' Reads the member path from a parameterless lambda through the same GetMemberName walk.
        ''' </summary>
        Public Shared Function [For](expression As Expression(Of Func(Of Object)), find As String, replaceWith As String) As String
            Return PropertyName.GetMemberName(expression.Body)
        End Function

        ''' <summary>
        ''' Walks a member chain recursively. For x.DefaultNominalCode.AccountReference, the outer
        ''' node's inner expression is a member access, so the result is "DefaultNominalCode" &amp;
        ''' "." &amp; "AccountReference". The lambda parameter x is not a member access, so its name
        ''' never appears.
        ''' </summary>
        Public Shared Function GetMemberName(expression As Expression) As String
            If TypeOf expression Is MemberExpression Then
                ' Reference type property or field  
                Dim memberExpression = DirectCast(expression, MemberExpression)
                ' Recurses only while the inner node is itself a member access; otherwise the name
                ' of the last member alone is returned.
                If memberExpression.Expression.NodeType = ExpressionType.MemberAccess Then
                    Return PropertyName.GetMemberName(memberExpression.Expression) & "." & Convert.ToString(memberExpression.Member.Name)
                End If
                Return memberExpression.Member.Name
            End If

            If TypeOf expression Is UnaryExpression Then
                ' Property, field of method returning value type  
                Dim unaryExpression = DirectCast(expression, UnaryExpression)
                ' Only a Convert wrapper is unwrapped; any other unary node, such as a negation,
                ' throws.
                If unaryExpression.NodeType <> ExpressionType.Convert Then
                    Throw New Exception(String.Format("Cannot interpret member from {0}", expression))
                End If
                Return PropertyName.GetMemberName(unaryExpression.Operand)
            Else
                ' Anything other than a member or Convert node, for example a method call or a
                ' constant, cannot yield a name and throws.
                Throw New Exception(String.Format("Could not determine member from {0}", expression))
            End If
        End Function
    End Class
End Class
End Namespace
