' Carries one set of detail-level values as a data-contract object made only of get-set properties
' over private fields. Every property has DataMember, so all eighteen are serialized. None has
' validation or conversion logic, so values pass through exactly as assigned.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Namespace SL
<DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
Public Class SLInvdeDTO

#Region "Private members"

    ''' <summary>
    ''' String fields start as Nothing. The two Decimal fields start at 0.
    ''' </summary>
    Dim _Commodity As String
    Dim _CountryOrig As String
    Dim _Cssdstate As String
    Dim _Delterms As String
    Dim _Heldhere As String
    Dim _Locvalprocess As Decimal
    Dim _Nature As String
    Dim _ProcInd As String
    Dim _ProductGFP As String
    Dim _Spare As String
    Dim _SSDState As String
    Dim _StatInd As String
    Dim _SuppUnitQty As Decimal
    Dim _Trankey As String
    Dim _TransportMode As String
    Dim _TrnValProcess As String
    Dim _WeightKG As String
    Dim _WhGFP As String

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' No Name or Order is given, so the element takes the property's own name.
    ''' DataContractSerializer orders such members alphabetically rather than in declaration order.
    ''' </summary>
    <DataMember()>
    Public Property Commodity As String
        Get
            Return _Commodity
        End Get
        Set(value As String)
            _Commodity = value
        End Set
    End Property

    <DataMember()>
    Public Property CountryOrig As String
        Get
            Return _CountryOrig
        End Get
        Set(value As String)
            _CountryOrig = value
        End Set
    End Property

    <DataMember()>
    Public Property Cssdstate As String
        Get
            Return _Cssdstate
        End Get
        Set(value As String)
            _Cssdstate = value
        End Set
    End Property

    <DataMember()>
    Public Property Delterms As String
        Get
            Return _Delterms
        End Get
        Set(value As String)
            _Delterms = value
        End Set
    End Property

    <DataMember()>
    Public Property Heldhere As String
        Get
            Return _Heldhere
        End Get
        Set(value As String)
            _Heldhere = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue is metadata from System.ComponentModel only. It does not assign 0; the field is
    ''' 0 simply because Decimal defaults to 0.
    ''' </summary>
    <DataMember()>
    <DefaultValue(0)>
    Public Property Locvalprocess As Decimal
        Get
            Return _Locvalprocess
        End Get
        Set(value As Decimal)
            _Locvalprocess = value
        End Set
    End Property

    <DataMember()>
    Public Property Nature As String
        Get
            Return _Nature
        End Get
        Set(value As String)
            _Nature = value
        End Set
    End Property

    <DataMember()>
    Public Property ProcInd As String
        Get
            Return _ProcInd
        End Get
        Set(value As String)
            _ProcInd = value
        End Set
    End Property

    <DataMember()>
    Public Property ProductGFP As String
        Get
            Return _ProductGFP
        End Get
        Set(value As String)
            _ProductGFP = value
        End Set
    End Property

    <DataMember()>
    Public Property Spare As String
        Get
            Return _Spare
        End Get
        Set(value As String)
            _Spare = value
        End Set
    End Property

    <DataMember()>
    Public Property SSDState As String
        Get
            Return _SSDState
        End Get
        Set(value As String)
            _SSDState = value
        End Set
    End Property

    <DataMember()>
    Public Property StatInd As String
        Get
            Return _StatInd
        End Get
        Set(value As String)
            _StatInd = value
        End Set
    End Property

    ''' <summary>
    ''' Same as Locvalprocess: the attribute only describes a default and sets nothing itself.
    ''' </summary>
    <DataMember()>
    <DefaultValue(0)>
    Public Property SuppUnitQty As Decimal
        Get
            Return _SuppUnitQty
        End Get
        Set(value As Decimal)
            _SuppUnitQty = value
        End Set
    End Property

    <DataMember()>
    Public Property Trankey As String
        Get
            Return _Trankey
        End Get
        Set(value As String)
            _Trankey = value
        End Set
    End Property

    <DataMember()>
    Public Property TransportMode As String
        Get
            Return _TransportMode
        End Get
        Set(value As String)
            _TransportMode = value
        End Set
    End Property

    <DataMember()>
    Public Property TrnValProcess As String
        Get
            Return _TrnValProcess
        End Get
        Set(value As String)
            _TrnValProcess = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text, so any string is accepted. No numeric check happens here.
    ''' </summary>
    <DataMember()>
    Public Property WeightKG As String
        Get
            Return _WeightKG
        End Get
        Set(value As String)
            _WeightKG = value
        End Set
    End Property

    <DataMember()>
    Public Property WhGFP As String
        Get
            Return _WhGFP
        End Get
        Set(value As String)
            _WhGFP = value
        End Set
    End Property

#End Region
End Class
End Namespace
