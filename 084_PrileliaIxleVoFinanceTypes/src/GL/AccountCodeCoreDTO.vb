' Defines the general-ledger account code record that the editable DTO and the download form build
' on. AccountCodeCommonDTO adds balance, period-movement and posting fields to
' BaseFinancialCodeDTO. Its CopyFrom fills the base fields first and then its own.
' AccountCodeCommonDownloadDTO and AccountCodeDownloadDTO form a separate, flatter shape on
' NLPCDownloadDTO, and every property they declare is a string.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

Namespace GL
<Serializable()> _
<Runtime.Serialization.DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class AccountCodeCommonDTO
    Inherits BaseFinancialCodeDTO

    <DTOField("Short Description", 15)> _
        <Runtime.Serialization.DataMember()> Public Property ShortDescription As String
    <DTOField("Current Balance", 10, CType(32, SpecialProperties))> _
        <Runtime.Serialization.DataMember()> Public Property CurrentBalance As Double?
    ''' <summary>
    ''' Both period-figure properties get a new PeriodFigures object for each instance built with
    ''' New, so they are not Nothing right after construction.
    ''' </summary>
    <DTOField("Previous Year Movement", SpecialProperties.ReadOnlyDTO)> _
        <Runtime.Serialization.DataMember()> _
        Public Property PreviousYearMovement As New Data.GL.PeriodFigures
    <DTOField("Previous Year Movement Reporting", SpecialProperties.ReadOnlyDTO)> _
        <Runtime.Serialization.DataMember()> _
        Public Property PreviousYearMovementRep As New Data.GL.PeriodFigures

    ''' <summary>
    ''' The explicitly backed properties are Overridable, so a derived class can replace their get
    ''' and set logic; here they store and return the value unchanged.
    ''' </summary>
    Private _SecurityCategory As String
    <DTOField("Security Category", 4)> _
        <Runtime.Serialization.DataMember()> _
    Public Overridable Property SecurityCategory() As String
        Get
            Return _SecurityCategory
        End Get
        Set(ByVal Value As String)
            _SecurityCategory = Value
        End Set
    End Property

    Private _ArchivePeriod As String
    <DTOField("Archive Period", 2)> _
        <Runtime.Serialization.DataMember()> _
    Public Overridable Property ArchivePeriod() As String
        Get
            Return _ArchivePeriod
        End Get
        Set(ByVal Value As String)
            _ArchivePeriod = Value
        End Set
    End Property

    Private _CreditDebitInd As String
    <DTOField("Debit(D) / Credit(C)", 1)> _
        <Runtime.Serialization.DataMember()> _
    Public Overridable Property CreditDebitInd() As String
        Get
            Return _CreditDebitInd
        End Get
        Set(ByVal Value As String)
            _CreditDebitInd = Value
        End Set
    End Property

    Private _DirectPosting As String
    <DTOField("Direct Posting", 1)> _
        <Runtime.Serialization.DataMember()> _
    Public Overridable Property DirectPosting() As String
        Get
            Return _DirectPosting
        End Get
        Set(ByVal Value As String)
            _DirectPosting = Value
        End Set
    End Property

    Private _Revalue As Boolean?
    <DTOField("Revalue")> _
    <Runtime.Serialization.DataMember()> _
    Public Overridable Property Revalue As Boolean?
        Get
            Return _Revalue
        End Get
        Set(ByVal Value As Boolean?)
            _Revalue = Value
        End Set
    End Property

    <DTOField("Memo", 10)> <Runtime.Serialization.DataMember()> Public Property Memo As String

    Private _SummaryPosting As Boolean?
    <DTOField("Summary Posting")> _
        <Runtime.Serialization.DataMember()> _
    Public Overridable Property SummaryPosting As Boolean?
        Get
            Return _SummaryPosting
        End Get
        Set(ByVal Value As Boolean?)
            _SummaryPosting = Value
        End Set
    End Property

    Private _AccountType As String
    <DTOField("Account Type", 1)> _
        <Runtime.Serialization.DataMember()> _
    Public Overridable Property AccountType() As String
        Get
            Return _AccountType
        End Get
        Set(ByVal Value As String)
            _AccountType = Value
        End Set
    End Property

    ''' <summary>
    ''' LastPeriod is serialized but, unlike the properties around it, carries no DTOField
    ''' attribute.
    ''' </summary>
    <Runtime.Serialization.DataMember()> Public Property LastPeriod As Integer?

    <DTOField("Adjustments")> <Runtime.Serialization.DataMember()> Public Property Adjustments As Double?

    ''' <summary>
    ''' Declared with Overloads, so the overload that runs is picked by the argument's declared
    ''' type; AccountCodeDTO adds its own overload that calls this one. The source must not be
    ''' Nothing, because the base call and the With block read its members.
    ''' </summary>
    Public Overloads Sub CopyFrom(ByRef accountCodeDTO As AccountCodeCommonDTO)
        ' Copies the BaseFinancialCodeDTO fields, including the trailing elements, before the
        ' account-specific ones.
        MyBase.CopyFrom(accountCodeDTO)
        With accountCodeDTO
            Me.ShortDescription = .ShortDescription
            Me.CurrentBalance = .CurrentBalance
            Me.PreviousYearMovementRep = .PreviousYearMovementRep
            Me.PreviousYearMovement = .PreviousYearMovement
            Me.SecurityCategory = .SecurityCategory
            Me.ArchivePeriod = .ArchivePeriod
            Me.CreditDebitInd = .CreditDebitInd
            Me.DirectPosting = .DirectPosting
            Me.Revalue = .Revalue
            Me.AccountType = .AccountType
            Me.Memo = .Memo
            Me.SummaryPosting = .SummaryPosting
            Me.LastPeriod = .LastPeriod
            Me.Adjustments = .Adjustments
        End With
    End Sub

End Class
''' <summary>
''' A flat download shape: it overrides Code and Description of NLPCDownloadDTO as serialized
''' auto-properties and adds Type and Direct as strings.
''' </summary>
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class AccountCodeCommonDownloadDTO
    Inherits NLPCDownloadDTO

    <DataMember()> _
    Public Overrides Property Code As String

    <DataMember()> _
    Public Overrides Property Description As String
    <DataMember()> _
    Public Property [Type] As String

    <DataMember()> _
    Public Property Direct As String

End Class
''' <summary>
''' Adds a Create string; these types define no conversion between it and
''' AccountCodeDTO.AllowCreate, which is a nullable Boolean.
''' </summary>
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class AccountCodeDownloadDTO
    Inherits AccountCodeCommonDownloadDTO

    <DataMember()> _
    Public Property Create As String

End Class

End Namespace
