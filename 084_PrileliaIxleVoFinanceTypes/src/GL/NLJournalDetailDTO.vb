' Defines the serializable data objects for nominal-ledger journals: a GL code record, a journal
' base whose journal list is built on demand and tied back to it as parent, a journal detail line
' carrying currency conversion and reporting values, and a list of detail lines bound to their
' parent journal. Parent links are set whenever a list is created or assigned, so each list knows
' its owner. Both Equals overrides compare selected fields with VB operators, under which Nothing
' strings equal empty ones. The detail line first defers to its base class comparison.
Imports Prilelia.IxleVo.Common.Types.ChartOfAccounts
Imports Prilelia.IxleVo.Finance.Types.ChartOfAccounts

Namespace GL


 

#Region "GLDetailsDTO"

  ''' <summary>
  ''' Equality rests only on the three code strings, so two records that differ only in posting-code
  ''' or short-code data compare equal.
  ''' </summary>
  <Runtime.Serialization.DataContract(Namespace:="http://www.erp-types.example/IxleVo")> _
  Public Class GLDetailsDTO
    Inherits Prilelia.DTO.Base.BusinessDTO
    Implements IGLCodeDetails

    Public Property PostingCodeData As PostingCodeDTO Implements GL.IGLCodeDetails.PostingCodeData
    Public Property ShortCodeData As NLShortCodeDTO Implements GL.IGLCodeDetails.ShortCodeData
    <DTO.Base.Attributes.DTOField("Nominal Code")>
    Public Property NominalCode As String Implements GL.IGLCodeDetails.NominalCode
    Public Property CostCentre As String Implements GL.IGLCodeDetails.CostCentre
    Public Property AccountCode As String Implements GL.IGLCodeDetails.AccountCode


    ''' <summary>
    ''' Compares with VB string operators, so Nothing and an empty string count as the same:
    ''' AccountCode Nothing against "" passes. Any other type, or Nothing, goes to the base
    ''' comparison instead.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      Dim objGLDetailsDTO As GLDetailsDTO = TryCast(obj, GLDetailsDTO)
      If Not objGLDetailsDTO Is Nothing Then
        With objGLDetailsDTO
          If .AccountCode <> AccountCode Then Return False
          If .CostCentre <> CostCentre Then Return False
          If .NominalCode <> NominalCode Then Return False
        End With
      Else
        Return MyBase.Equals(obj)
      End If
      Return True
    End Function


  End Class

#End Region

  ''' <summary>
  ''' Journal header base that owns its journal list; readers never see a Nothing list because the
  ''' getter builds one.
  ''' </summary>
  <Runtime.Serialization.DataContract(Namespace:="http://www.erp-types.example/IxleVo")> _
   Public Class NLJournalBaseDTO
    Inherits Prilelia.IxleVo.Common.Types.Data.CompanyBusinessDTO
    Implements Financial.IFinancialBase

    <Runtime.Serialization.DataMember()> _
                <DTO.Base.Attributes.DTOField("NLJournals2", DTO.Base.Attributes.SpecialProperties.IsList)> _
                    Public Property NLJournalsList As NLJournalsList
      Get
        ' Built on first read with this object as parent, so Children and serializers reading the
        ' property get an empty list rather than Nothing.
        If _nlJournalsListt Is Nothing Then
          _nlJournalsListt = New NLJournalsList(Me)
        End If
        Return _nlJournalsListt
      End Get
      Set(value As NLJournalsList)
        _nlJournalsListt = value
        ' Reattaches an assigned list to this object so its parent matches the owner it was handed
        ' to.
        _nlJournalsListt.SetParent(Me)
      End Set
    End Property

    Public Overrides Property Children As Prilelia.DTO.Base.Core.IChildrenList
      Get
        ' Reading Children goes through NLJournalsList, so it also creates the list on first
        ' access.
        Return NLJournalsList
      End Get
      Set(value As Prilelia.DTO.Base.Core.IChildrenList)
        Throw New NotImplementedException
      End Set
    End Property


    Public ReadOnly Property BatchList As Financial.IFinancialBatchList Implements Financial.IFinancialBase.BatchList
      Get
        Throw New NotImplementedException
      End Get
    End Property


    <Runtime.Serialization.DataMember()> _
         Public Property DontSave As Boolean Implements Financial.IFinancialBase.DontSave
    ''' <summary>
    ''' Backing field; stays Nothing until NLJournalsList is first read or assigned.
    ''' </summary>
    Private _nlJournalsListt As NLJournalsList

  End Class


#Region "NLJournalDetailDTO"

  <Runtime.Serialization.DataContract()> _
Public Class NLJournalDetailDTO
    Inherits Financial.FinancialTransDetailDTO

#Region "Properties"
    ''' <summary>
    ''' Back-reference to the owning journal; the two flags are combined with Or, so both apply to
    ''' this property.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
              <DTO.Base.Attributes.DTOField("Journal HeaderDTO", DTO.Base.Attributes.SpecialProperties.IsParentReference Or DTO.Base.Attributes.SpecialProperties.IgnoreProperty)> _
    Public Property NLJournalDTO As NLJournalDTO

    ''' <summary>
    ''' Exposes the journal header through the base class's item slot; the setter's DirectCast
    ''' throws InvalidCastException if given an item of any other type.
    ''' </summary>
    Public Overrides Property ItemDTO As Financial.IFinancialTransItem
      Get
        Return NLJournalDTO
      End Get
      Set(value As Financial.IFinancialTransItem)
        NLJournalDTO = DirectCast(value, NLJournalDTO)
      End Set
    End Property

    <Runtime.Serialization.DataMember()> _
       <DTO.Base.Attributes.DTOField("VAT Code", 3)> _
        Public Overrides Property VATCode As String


    ''' <summary>
    ''' Nominal item’s transaction-to-base currency exchange rate.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
      <DTO.Base.Attributes.DTOField("Transaction-base currency exchange rate")> _
    Public Property TransBaseExcRate As System.Nullable(Of Double)


    ''' <summary>
    ''' Nominal item’s credit value (the base currency portion).
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
    <DTO.Base.Attributes.DTOField("Credit Value")> _
    Public Property CreditValue As System.Nullable(Of Double)


    ''' <summary>
    ''' Nominal item’s debit value (the base currency portion).
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
      <DTO.Base.Attributes.DTOField("Debit Value")> _
    Public Property DebitValue As System.Nullable(Of Double)


    ''' <summary>
    ''' Nominal item’s base-to-reporting conversion operator.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
       <DTO.Base.Attributes.DTOField("Base-reporting operator")> _
    Public Property BaseRepOperator As String


    ''' <summary>
    ''' Nominal item’s reporting value.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
     <DTO.Base.Attributes.DTOField("Reporting amount")> _
    Public Property ReportingValue As System.Nullable(Of Double)


    ''' <summary>
    ''' Nominal item’s base-to-reporting currency exchange rate.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
     <DTO.Base.Attributes.DTOField("Base-reporting currency exchange rate")> _
    Public Property BaseRepExcRate As System.Nullable(Of Double)


    ''' <summary>
    ''' Nominal item’s reporting currency.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
    <DTO.Base.Attributes.DTOField("Reporting Currency")> _
    Public Property ReportingCurrencyCode As String

    ''' <summary>
    ''' Unlike its neighbours it has no DataMember attribute, so the data contract serializer does
    ''' not carry it; the same holds for IsEmptyLine and ExpandedShortCodeItems.
    ''' </summary>
    Public Property FixRateInd As String


    ''' <summary>
    ''' Nominal item’s transaction-to-base currency fixed rate indicator.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
       <DTO.Base.Attributes.DTOField("Transaction-Base Fixed Rate Indicator", 1)> _
    Public Property TransBaseFixRateInd As String


    ''' <summary>
    ''' Nominal item’s transaction-to-base currency indicator.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
    <DTO.Base.Attributes.DTOField("Transaction-Base Currency indicator", 1)> _
    Public Property TransBaseFreqInd As String


    ''' <summary>
    ''' Nominal item’s base-to-reporting currency fixed rate indicator.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
     <DTO.Base.Attributes.DTOField("Base-Reporting Fixed Rate Indicator", 1)> _
    Public Property BaseReptFixRateInd As String


    ''' <summary>
    ''' Nominal item’s revaluation state.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
     <DTO.Base.Attributes.DTOField("Revalue Status", 1)> _
    Public Property RevalueStat As String


    ''' <summary>
    ''' Extended text for item.
    ''' </summary>
    <Runtime.Serialization.DataMember()> _
              <DTO.Base.Attributes.DTOField("DA0583 Extended Detail Text", 300)> _
    Public Property ExtendedLongText As String

    <Runtime.Serialization.DataMember()> _
     <DTO.Base.Attributes.DTOField("Narrative for line", 30)> _
Public Overrides Property Description As String

    Public Property IsEmptyLine As Boolean

    ''' <summary>
    ''' Detail lines of this same type; starts as Nothing, as nothing in this class creates it.
    ''' </summary>
    Public Property ExpandedShortCodeItems As List(Of NLJournalDetailDTO)

#End Region

#Region "Overrides"
    ''' <summary>
    ''' Decimal places come from the transaction-to-base conversion held by the base class; if that
    ''' is Nothing this throws NullReferenceException.
    ''' </summary>
    Public Overrides Function CurrDecPlaces() As Integer
      Return Me.TransBaseCurrConv.DecimalPlaces
    End Function

    ''' <summary>
    ''' The base comparison must pass first, and only then is obj cast, so the fields below are
    ''' checked on top of whatever the base compares.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      If Not MyBase.Equals(obj) Then Return False
      With DirectCast(obj, NLJournalDetailDTO)
        ' A Nullable Double comparison yields Nothing when either side is Nothing, and If treats
        ' that as False, so 1.5 against Nothing does not return False here; only two present,
        ' differing values do.
        If .TransBaseExcRate <> TransBaseExcRate Then Return False
        If .CreditValue <> CreditValue Then Return False
        If .DebitValue <> DebitValue Then Return False
        If .BaseRepOperator <> BaseRepOperator Then Return False
        If .ReportingValue <> ReportingValue Then Return False
        If .BaseRepExcRate <> BaseRepExcRate Then Return False
        ' String fields use VB comparison, so Nothing and "" are equal.
        If .ReportingCurrencyCode <> ReportingCurrencyCode Then Return False
        If .TransBaseFixRateInd <> TransBaseFixRateInd Then Return False
        If .TransBaseFreqInd <> TransBaseFreqInd Then Return False
        If .BaseReptFixRateInd <> BaseReptFixRateInd Then Return False
        ' TransCurrencyCode, TransCurrencyType and TransBaseOperator are inherited members,
        ' compared here alongside this class's own fields.
        If .TransCurrencyCode <> TransCurrencyCode Then Return False
        If .TransCurrencyType <> TransCurrencyType Then Return False
        If .TransBaseOperator <> TransBaseOperator Then Return False
        If .RevalueStat <> RevalueStat Then Return False
        If .ExtendedLongText <> ExtendedLongText Then Return False
      End With
      Return True
    End Function

#End Region

    
  End Class


  ''' <summary>
  ''' Serializable collection of detail lines whose parent is a journal header.
  ''' </summary>
  <Runtime.Serialization.CollectionDataContract(Namespace:="http://www.erp-types.example/IxleVo")> _
      Public Class NLJournalDetailList
    Inherits DTO.Base.Core.BusinessListBase(Of NLJournalDetailDTO)


    ''' <summary>
    ''' Binds the list to its journal on creation so every list made this way knows its owner.
    ''' </summary>
    Public Sub New(parent As NLJournalDTO)
      MyBase.New()
      SetParent(parent)
    End Sub

    ''' <summary>
    ''' Protected so outside code cannot build a list without a parent; derived types can still call
    ''' it.
    ''' </summary>
    Protected Sub New()
      ' prevent direct creation
    End Sub

  End Class

#End Region

End Namespace
