' Forms the shared header for aged-balance reports: a retrospective date and four period dates,
' all nullable. They are exposed through IAgedHeaderBase so callers can read them without knowing
' the concrete report type. Subclasses supply the row list through AgedItemList, typed as
' TChildren. The inherited Children property is routed to that list, so generic code that walks
' Children sees the same object. Instances come only from subclasses, because the class is
' MustInherit and its constructor is Protected.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.Data

Namespace SL.Debtors

    Public MustInherit Class AgedCreditorsDebtorsMainBaseDTO(Of TChild As BaseCreditorsDebtorsDTO, TChildren As Prilelia.DTO.Base.Core.IChildrenList)
        Inherits Prilelia.IxleVo.Common.Types.Data.CompanyBusinessDTO
        Implements IAgedHeaderBase


#Region "Class Constructors"

        Protected Sub New()
            MyBase.New()
        End Sub

#End Region

#Region " Prilelia defined declarations "

        ''' <summary>
        ''' The period dates are independent of each other. Nothing here checks their order or their
        ''' relation to RetrospectiveDate, so a header with only some of them set is accepted as it
        ''' is.
        ''' </summary>
        Private _RetrospectiveDate As Date?
        Private _PeriodDate1 As Date?
        Private _PeriodDate2 As Date?
        Private _PeriodDate3 As Date?
        Private _PeriodDate4 As Date?

#End Region 'Prilelia defined declarations

#Region " Prilelia Defined Properties "

        Public MustOverride ReadOnly Property AgedItemList() As TChildren

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Retrospective date for the report")> _
        Public Property RetrospectiveDate() As Date? Implements IAgedHeaderBase.RetrospectiveDate
            Get
                Return _RetrospectiveDate
            End Get
            Set(ByVal Value As Date?)
                _RetrospectiveDate = Value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Enter period date 1")> _
        Public Property PeriodDate1() As Date? Implements IAgedHeaderBase.PeriodDate1
            Get
                Return _PeriodDate1
            End Get
            Set(ByVal Value As Date?)
                _PeriodDate1 = Value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Enter period date 2")> _
        Public Property PeriodDate2() As Date? Implements IAgedHeaderBase.PeriodDate2
            Get
                Return _PeriodDate2
            End Get
            Set(ByVal Value As Date?)
                _PeriodDate2 = Value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Enter period date 3")> _
        Public Property PeriodDate3() As Date? Implements IAgedHeaderBase.PeriodDate3
            Get
                Return _PeriodDate3
            End Get
            Set(ByVal Value As Date?)
                _PeriodDate3 = Value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()> _
        <DTOField("Enter period date 4")> _
        Public Property PeriodDate4() As Date? Implements IAgedHeaderBase.PeriodDate4
            Get
                Return _PeriodDate4
            End Get
            Set(ByVal Value As Date?)
                _PeriodDate4 = Value
            End Set
        End Property

        ''' <summary>
        ''' Each read calls AgedItemList again, so a subclass that builds its list lazily and caches
        ''' it hands back the same instance every time.
        ''' </summary>
        Public Overrides Property Children() As Prilelia.DTO.Base.Core.IChildrenList
            Get
                Return Me.AgedItemList
            End Get
            Set(ByVal value As Prilelia.DTO.Base.Core.IChildrenList)
                ' Assigning Children throws NotImplementedException, so code that rebuilds objects
                ' by setting Children cannot replace the list. The only list a header has is the
                ' one AgedItemList yields.
                Throw New NotImplementedException
            End Set
        End Property

#End Region 'Prilelia Defined Properties

    End Class

End Namespace
