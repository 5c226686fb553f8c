Imports Prilelia.IxleVo.Finance.Types.CE

Namespace CE

    ''' <summary>
    ''' Currency code browse: code and description, the code written into the range browsed; a
    ''' typed value finds the codes that contain it.
    ''' </summary>
    Public MustInherit Class CurrencyCodeToRange

        Inherits SimpleBrowseBase(Of CurrencyCodeDTO)

        ''' <summary>
        ''' The constructor is protected, so only derived browses create one. The parameters pass
        ''' straight to SimpleBrowseBase.
        ''' </summary>
        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub ConfigureBrowse()
            ' There are two columns, code then description. Each header text is paired with a
            ' lambda that picks the bound property.
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                ColumnFactory.Create("Currency Code", Function(x) x.CurrencyCode),
                ColumnFactory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "Currency Codes"
        End Sub

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CurrencyCodeDTO)) As IList
            ' The typed value is trimmed, then every currency code containing it is kept. The
            ' match is case-sensitive: " EU" becomes "EU", which matches "EUR" but not "eur". An
            ' empty value after trimming matches every code.
            Return checkValueInItems.Where(Function(x) x.CurrencyCode.Contains(value.Trim())).ToList()
        End Function

        ''' <summary>
        ''' Each row's primary value is its currency code, not its description.
        ''' </summary>
        Protected Overrides Function PrimaryColumnValue(dto As CurrencyCodeDTO) As String
            Return dto.CurrencyCode
        End Function

    End Class

    ''' <summary>
    ''' Currency type browse, as the currency code browse.
    ''' </summary>
    Public MustInherit Class CurrencyTypeToRange

        Inherits SimpleBrowseBase(Of CurrencyTypeDTO)

        ''' <summary>
        ''' The constructor is protected, so only derived browses create one. The parameters pass
        ''' straight to the base.
        ''' </summary>
        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub ConfigureBrowse()
            ' The columns are currency type then description, mirroring the currency code browse.
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                ColumnFactory.Create("Currency Type", Function(x) x.CurrencyType),
                ColumnFactory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "Currency Types"
        End Sub

        ''' <summary>
        ''' Filtering works like the currency code filter: the value is trimmed, then matched
        ''' case-sensitively with Contains. A value of " SP" becomes "SP" and keeps every type
        ''' containing it.
        ''' </summary>
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CurrencyTypeDTO)) As IList
            Return checkValueInItems.Where(Function(x) x.CurrencyType.Contains(value.Trim())).ToList()
        End Function

        ''' <summary>
        ''' Each row's primary value is its currency type.
        ''' </summary>
        Protected Overrides Function PrimaryColumnValue(dto As CurrencyTypeDTO) As String
            Return dto.CurrencyType
        End Function

    End Class

    ''' <summary>
    ''' VAT code browse: code and description.
    ''' </summary>
    Public MustInherit Class VATCodesBase

        Inherits SimpleBrowseBase(Of VATCodeDTO)

        ''' <summary>
        ''' The constructor is protected, so only derived browses create one.
        ''' </summary>
        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' Only the columns and caption are set here. Filtering and the primary column value are
        ''' left to SimpleBrowseBase or a derived class.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                ColumnFactory.Create("VAT Code", Function(x) x.VatCode),
                ColumnFactory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "VAT Codes"
        End Sub

    End Class

    ''' <summary>
    ''' VAT register browse: register and description, the register written into the range.
    ''' </summary>
    Public MustInherit Class VATRegisterBase

        Inherits SimpleBrowseBase(Of CeregsdDTO)

        ''' <summary>
        ''' The constructor is protected, so only derived browses create one.
        ''' </summary>
        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub ConfigureBrowse()
            ' The columns are register then description, both bound through CeregsdDTO lambdas.
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                ColumnFactory.Create("Register", Function(x) x.Register),
                ColumnFactory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "VAT Registers"
        End Sub

        ''' <summary>
        ''' Each row's primary value is its register, not its description.
        ''' </summary>
        Protected Overrides Function PrimaryColumnValue(dto As CeregsdDTO) As String
            Return dto.Register
        End Function

    End Class

End Namespace
