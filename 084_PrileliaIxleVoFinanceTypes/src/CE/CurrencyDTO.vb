' Defines value-holding transfer types for exchange rates, currencies, VAT codes, calendars and
' code tables; only two constructors and one equality override carry logic. Rates pass from a
' CERateDTO into an ExchangeRateDTO through its copy constructor, and ExchangeRateDTOList groups
' such rates under a parent object. ExchangeRateDownloadRanges carries From/To bounds for
' selecting rates. A CECurrencyDTO can hang off a rate as its base record. VATCodeDTO compares by
' value over a fixed set of its fields.
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports System.Xml.Serialization
Imports System.Runtime.Serialization

Namespace CE

    ''' <summary>
    ''' Each selection key comes as a From/To pair of strings, except the spot dates, which are
    ''' nullable so either bound can be left without a value; nothing here checks that From sorts
    ''' before To.
    ''' </summary>
    <DataContract()>
    Public Class ExchangeRateDownloadRanges
        <DataMember()> Public Property FromBase As String
        <DataMember()> Public Property ToBase As String
        <DataMember()> Public Property FromCode As String
        <DataMember()> Public Property ToCode As String
        <DataMember()> Public Property FromPeriod As String
        <DataMember()> Public Property ToPeriod As String
        <DataMember()> Public Property FromType As String
        <DataMember()> Public Property ToType As String
        <DataMember()> Public Property FromSpotDate As Date?
        <DataMember()> Public Property ToSpotDate As Date?
        <DataMember()> Public Property FromYear As String
        <DataMember()> Public Property ToYear As String
    End Class

    ''' <summary>
    ''' Typed list of exchange rates on the shared business-list base; the constructors differ only
    ''' in whether they seed the list from an existing IList and whether they record a parent
    ''' through SetParent.
    ''' </summary>
    Public Class ExchangeRateDTOList
        Inherits Prilelia.DTO.Base.Core.BusinessListBase(Of ExchangeRateDTO)
        ''' <summary>
        ''' Takes an ExchangeRateDTO as parent, while the seeding overload below takes an
        ''' ExchangeRateBaseDTO, so the two paths record different parent types.
        ''' </summary>
        Public Sub New(ByVal parent As ExchangeRateDTO)
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Seeds the list through the base constructor before the parent is recorded.
        ''' </summary>
        Public Sub New(ByVal list As IList(Of ExchangeRateDTO), ByVal parent As ExchangeRateBaseDTO)
            MyBase.New(list)
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Seeds the list but records no parent, as does the parameterless constructor below.
        ''' </summary>
        Public Sub New(ByVal list As IList(Of ExchangeRateDTO))
            MyBase.New(list)
        End Sub
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Adds frequency, description and a link to a base currency to the rate fields inherited from
    ''' CERateDTO; it is marked for both binary and data contract serialization.
    ''' </summary>
    <Serializable(), DataContract()>
    Public Class ExchangeRateDTO
        Inherits CERateDTO

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copies the eight rate fields one by one, so any other field CERateDTO holds keeps its
        ''' default on the new object.
        ''' </summary>
        Public Sub New(ByVal ceRateDTO As CERateDTO)
            With ceRateDTO
                Me.Code = .Code
                Me.Base = .Base
                Me.ExchangeRate = .ExchangeRate
                Me.Period = .Period
                Me.SourceID = .SourceID
                Me.SpotDate = .SpotDate
                Me.Type = .Type
                Me.Year = .Year

                ' Appends the source's entries to this object's RecordsFound rather than assigning
                ' the collection, so anything this object already held stays in front of them.
                Me.RecordsFound.AddRange(.RecordsFound)
            End With
        End Sub

        ''' <summary>
        ''' Both extra fields are data members, but their DTOField attributes carry NotPersisted.
        ''' </summary>
        <DataMember(), DTOField("Frequency", 1, SpecialProperties.NotPersisted)>
        Public Property Frequency As String
        <DataMember(), DTOField("Description", 30, SpecialProperties.NotPersisted)>
        Public Property Description As String

        ''' <summary>
        ''' BaseRecordDTO and BaseExists have no DataMember attribute, so data contract
        ''' serialization leaves them out and they live only on the in-memory object.
        ''' </summary>
        Public Property BaseRecordDTO As CECurrencyDTO

        Public Property BaseExists As Boolean

    End Class

    ''' <summary>
    ''' Represents a Sage VAT Code
    ''' </summary>
    <DataContract([Namespace]:="http://schemas.example/IxleVo")>
    Public Class VATCodeDTO
        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property AuthSettDisc As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property ContraAcct As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property ControlAcct As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property Description As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property DifferenceAcct As String

        ''' <summary>
        ''' 'Enabled' 
        ''' Input/Output'
        ''' </summary>
        <DataMember> Public Property InputOutput As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property NetAcct As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property NewVatCode As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property Percentage As Double

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property PrepaymentAcct As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property SecondVatCode As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property ServiceCode As String

        ''' <summary>
        ''' 'Disabled'
        ''' </summary>
        <DataMember> Public Property Spare As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property Tolerance As Double

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property UnauthSettDisc As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property VatCode As String

        ''' <summary>
        ''' 'Enabled
        ''' DD/MM/YYYY'
        ''' </summary>
        <DataMember> Public Property VatExpiryDate As String

        ''' <summary>
        ''' '(T = Ticking, B = Bankers, N = None)'
        ''' </summary>
        <DataMember> Public Property RoundRule As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property LineCode As String

        ''' <summary>
        ''' 'Enabled
        ''' P (Purchase) or S (Sales)'
        ''' </summary>
        <DataMember> Public Property Ledger As String

        ''' <summary>
        ''' 'account code' - For VAT Code marked as deferred'
        ''' </summary>
        <DataMember> Public Property PendingAccount As String

        ''' <summary>
        ''' 'account code' - For VAT Code marked as payment date adjustment'
        ''' </summary>
        <DataMember> Public Property ContraAccount As String

        ''' <summary>
        ''' 'Enabled'
        ''' </summary>
        <DataMember> Public Property NonRecovRate As Double

        ''' <summary>
        ''' Unlike its neighbours, DiscountAcct has no DataMember attribute, so data contract
        ''' serialization drops it while Equals still compares it; a set value therefore makes a
        ''' round-tripped copy compare unequal to its source.
        ''' </summary>
        Public Property DiscountAcct As String

        ''' <summary>
        ''' Only the fields compared below decide equality. Spare, VatExpiryDate and ContraAcct
        ''' are not checked, so two codes that differ only in those are equal. The first field that
        ''' differs returns False.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            ' TryCast yields Nothing both for a Nothing argument and for any object that is
            ' neither a VATCodeDTO nor derived from one, and both cases return False next.
            Dim myObj As VATCodeDTO = TryCast(obj, VATCodeDTO)

            If myObj Is Nothing Then
                Return False
            End If

            ' String checks use VB's <> operator, which treats Nothing and a zero-length string as
            ' equal, so an unset field and an empty one do not break equality.
            If myObj.AuthSettDisc <> Me.AuthSettDisc Then
                Return False
            End If

            If myObj.ContraAccount <> Me.ContraAccount Then
                Return False
            End If

            If myObj.ControlAcct <> Me.ControlAcct Then
                Return False
            End If

            If myObj.Description <> Me.Description Then
                Return False
            End If

            If myObj.DifferenceAcct <> Me.DifferenceAcct Then
                Return False
            End If

            If myObj.DiscountAcct <> Me.DiscountAcct Then
                Return False
            End If

            If myObj.InputOutput <> Me.InputOutput Then
                Return False
            End If

            If myObj.Ledger <> Me.Ledger Then
                Return False
            End If

            If myObj.LineCode <> Me.LineCode Then
                Return False
            End If

            If myObj.NetAcct <> Me.NetAcct Then
                Return False
            End If

            If myObj.NewVatCode <> Me.NewVatCode Then
                Return False
            End If

            ' Doubles are compared exactly: a rate of 17.5 against 17.5000001 returns False, and a
            ' NaN makes the object unequal even to itself.
            If myObj.NonRecovRate <> Me.NonRecovRate Then
                Return False
            End If

            If myObj.PendingAccount <> Me.PendingAccount Then
                Return False
            End If

            If myObj.Percentage <> Me.Percentage Then
                Return False
            End If

            If myObj.PrepaymentAcct <> Me.PrepaymentAcct Then
                Return False
            End If

            If myObj.RoundRule <> Me.RoundRule Then
                Return False
            End If

            If myObj.SecondVatCode <> Me.SecondVatCode Then
                Return False
            End If

            If myObj.ServiceCode <> Me.ServiceCode Then
                Return False
            End If

            If myObj.VatCode <> Me.VatCode Then
                Return False
            End If

            If myObj.Tolerance <> Me.Tolerance Then
                Return False
            End If

            If myObj.UnauthSettDisc <> Me.UnauthSettDisc Then
                Return False
            End If

            Return True
        End Function

    End Class


    ''' <summary>
    ''' Holds a calendar row entirely as strings, including the period date and time, so any parsing
    ''' is left to callers; it carries no serialization attributes.
    ''' </summary>
    Public Class CECalendarDTO
        Public Property Calendar As String

        Public Property Financial As String

        Public Property CalendarYear As String

        Public Property CalendarPeriod As String

        Public Property CalendarDupe As String

        Public Property PeriodDate As String

        Public Property PeriodTime As String

        Public Property CalendarDescription As String
    End Class

    ''' <summary>
    ''' IsReference makes the data contract serializer keep object identity, writing an instance
    ''' reached twice only once and referring back to it. XmlElement with IsNullable on each
    ''' property makes XmlSerializer write a nil element for a Nothing value instead of omitting it.
    ''' </summary>
    <Serializable(), DataContract(IsReference:=True)>
    Public Class CECenacodeDTO
        '   Begin the definition of the public properties for the XML Web Service.

        ' Code property
        Private _code As String
        <DTOField("Code", 10), XmlElement(IsNullable:=True), DataMember()>
        Public Property Code As String
            Get
                Return _code
            End Get
            Set(ByVal Value As String)
                _code = Value
            End Set
        End Property


        ' Description property
        Private _description As String
        <DTOField("Description", 60), XmlElement(IsNullable:=True), DataMember()>
        Public Property Description As String
            Get
                Return _description
            End Get
            Set(ByVal Value As String)
                _description = Value
            End Set
        End Property


        ' Kind property
        Private _kind As String
        <DTOField("Kind", 3), XmlElement(IsNullable:=True), DataMember()>
        Public Property Kind() As String
            Get
                Return _kind
            End Get
            Set(ByVal Value As String)
                _kind = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs Kind, declared with the same DTOField arguments as CECenacodeDTO.Kind, with Valid;
    ''' unlike CECenacodeDTO it has no DataContract attribute.
    ''' </summary>
    Public Class CeCenatypeDTO
        ' Kind
        Private _kind As String
        <DTOField("Kind", 3), XmlElement(IsNullable:=True)>
        Public Property Kind() As String
            Get
                Return _kind
            End Get
            Set(ByVal Value As String)
                _kind = Value
            End Set
        End Property

        ' Valid
        Private _valid As String
        <DTOField("Valid", 1), XmlElement(IsNullable:=True)>
        Public Property Valid() As String
            Get
                Return _valid
            End Get
            Set(ByVal Value As String)
                _valid = Value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' Describes one currency and can be attached to a rate through ExchangeRateDTO.BaseRecordDTO.
    ''' SignificantDigits, PriceDecimalPlaces and the cross and fixed dates are nullable, so an
    ''' absent value stays distinct from zero or a default date. DecimalPlaces is a plain Integer
    ''' and reads 0 when never set.
    ''' </summary>
    Public Class CECurrencyDTO

        <DataMember()> Public Property Base As String
        <DataMember()> Public Property Year As String
        <DataMember()> Public Property Code As String
        <DataMember()> Public Property Type As String
        <DataMember()> Public Property Description As String
        <DataMember()> Public Property DecimalPlaces As Integer
        <DataMember()> Public Property ConversionOperator As String
        <DataMember()> Public Property TypeDescription As String
        <DataMember()> Public Property Frequency As String
        <DataMember()> Public Property RoundAccount As String
        <DataMember()> Public Property Tolerance As Double
        <DataMember()> Public Property PairCurrencyBase As String
        <DataMember()> Public Property PairCurrencyCode As String
        <DataMember()> Public Property SignificantDigits As Integer?
        <DataMember()> Public Property CrossCurrency As String
        <DataMember()> Public Property CrossDate As Date?
        <DataMember()> Public Property FixedIndicator As String
        <DataMember()> Public Property FixedDate As Date?
        <DataMember()> Public Property SubDenomination As String
        <DataMember()> Public Property ObsoleteIndicator As String
        <DataMember()> Public Property PriceDecimalPlaces As Integer?
    End Class

End Namespace
