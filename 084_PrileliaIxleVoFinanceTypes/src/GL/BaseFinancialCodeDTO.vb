' Defines the fields shared by financial code records: code, descriptions, analysis codes,
' suspension, currency and a fixed array of trailing elements. CopyFrom copies these fields from
' another instance, and Key gives Code to the MasterRecordDTO base as the record's key.
' AccountCodeCommonDTO and CostCentreDTO call this CopyFrom first and then copy their own fields.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace GL
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class BaseFinancialCodeDTO
    Inherits MasterRecordDTO

    Private _Code As String
    <DTOField("Code", 16)> _
    <System.Xml.Serialization.XmlElement(IsNullable:=False)> _
    <DataMember()> _
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal Value As String)
            _Code = Value
        End Set
    End Property

    <DataMember()> _
    Public Property TrailingElements As String() = New String(4) {}

    Private _Analysis1 As String
    <DTOField("Analysis 1", 10)> _
    <DataMember()> _
    Public Property Analysis1() As String
        Get
            Return _Analysis1
        End Get
        Set(ByVal Value As String)
            _Analysis1 = Value
        End Set
    End Property

    Private _Analysis2 As String
    <DTOField("Analysis 2", 10)> <DataMember()> _
    Public Property Analysis2() As String
        Get
            Return _Analysis2
        End Get
        Set(ByVal Value As String)
            _Analysis2 = Value
        End Set
    End Property

    Private _Analysis3 As String
    <DTOField("Analysis 3", 10)> _
    <DataMember()> _
    Public Property Analysis3() As String
        Get
            Return _Analysis3
        End Get
        Set(ByVal Value As String)
            _Analysis3 = Value
        End Set
    End Property

    Private _Description As String
    <DTOField("Description", 30)> <System.Xml.Serialization.XmlElement(IsNullable:=False)> <DataMember()> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain Boolean, so it defaults to False and, unlike the nullable flags in derived classes,
    ''' cannot hold an unset value.
    ''' </summary>
    Private _Suspended As Boolean
    <DTOField("Suspended", 1)> <DataMember()> _
    Public Property Suspended() As Boolean
        Get
            Return _Suspended
        End Get
        Set(ByVal Value As Boolean)
            _Suspended = Value
        End Set
    End Property

    Private _AlphaCode As String
    <DTOField("Alpha Code", 10)> <DataMember()> _
    Public Property AlphaCode() As String
        Get
            Return _AlphaCode
        End Get
        Set(ByVal Value As String)
            _AlphaCode = Value
        End Set
    End Property

    Private _Comments As String
    <DTOField("Comments", 30)> <DataMember()> _
    Public Property Comments() As String
        Get
            Return _Comments
        End Get
        Set(ByVal Value As String)
            _Comments = Value
        End Set
    End Property

    Private _CurrencyCode As String
    <DTOField("Currency", 3)> <DataMember()> _
    Public Overridable Property CurrencyCode() As String
        Get
            Return _CurrencyCode
        End Get
        Set(ByVal Value As String)
            _CurrencyCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies only the members declared in this class; members inherited from MasterRecordDTO are
    ''' left as they were. The source must not be Nothing.
    ''' </summary>
    Public Overloads Sub CopyFrom(ByRef baseCodeDTO As BaseFinancialCodeDTO)
        With baseCodeDTO
            Me.Code = .Code
            Me.Description = .Description
            Me.Suspended = .Suspended
            Me.AlphaCode = .AlphaCode
            Me.CurrencyCode = .CurrencyCode
            Me.Analysis1 = .Analysis1
            Me.Analysis2 = .Analysis2
            Me.Analysis3 = .Analysis3
            Me.Comments = .Comments
            ' Copies element by element into this record's own array, so this record keeps its own
            ' array instead of sharing the source's. The loop length comes from this array, so the
            ' source's TrailingElements must be at least as long, for example five entries at the
            ' default size, or indexing it fails.
            For i As Integer = 0 To Me.TrailingElements.Count - 1
                Me.TrailingElements(i) = .TrailingElements(i)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns Code directly, so a record with no code yet has a Nothing key, and changing Code
    ''' changes the key.
    ''' </summary>
    Public Overrides ReadOnly Property Key As String
        Get
            Return Code
        End Get
    End Property
End Class
End Namespace
