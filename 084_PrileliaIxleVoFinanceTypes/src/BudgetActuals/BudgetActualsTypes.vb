' Defines the serializable data contracts for budget-versus-actual results. A BudgetActualBaseDTO
' owns a BudgetActualsDTOList of BudgetActualsDTO rows, and each row holds a list of
' ActualsBudgetDTO entries. Each entry inherits BudgetDetailDTO, whose flat balance and period
' properties read and write straight through to one BalancesDTO instance, with a second
' BalancesDTO kept for foreign-currency figures. Every lazily created member builds its object on
' first read, so its getter never returns Nothing, even after Nothing was assigned.
' AgedDebtorsParameters is a separate parameter bag declared outside the namespace.
Imports System.ServiceModel
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data

Namespace BudgetActuals

    ''' <summary>
    ''' This holds the balances and period amounts of a budget
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")> _
    Public Class BalancesDTO
        ''' <summary>
        ''' This holds the amount related to the current period
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Current Period Movements For Entered Period")> _
        Public Property CurrentPeriodBalance As Double?
        ''' <summary>
        ''' This holds the Year to date total for the account
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Year to date movements")> _
        Public Property YearToDateBalance As Double?
        ''' <summary>
        ''' This holds the total for the year
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Year total")> _
        Public Property YearTotal As Double?
        ''' <summary>
        ''' This holds the current balance
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Current balance")> _
        Public Property CurrentBalance As Double?
        ''' <summary>
        ''' This holds the year opening balance
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Opening balance")> _
        Public Property OpeningYearBalance As Double?
        ''' <summary>
        ''' This holds the year closing balance
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Closing balance")> _
        Public Property ClosingYearBalance As Double?
        ''' <summary>
        ''' This holds the adjustment total
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Adjustments")> _
        Public Property Adjustments As Double?
        ''' <summary>
        ''' Period01 to Period18 give eighteen per-period slots. Each is a nullable Double, so a
        ''' period with no value (Nothing) stays distinct from a period whose amount is 0.
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Period01")> _
        Public Property Period01 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period02")> _
        Public Property Period02 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period03")> _
        Public Property Period03 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period04")> _
        Public Property Period04 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period05")> _
        Public Property Period05 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period06")> _
        Public Property Period06 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period07")> _
        Public Property Period07 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period08")> _
        Public Property Period08 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period09")> _
        Public Property Period09 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period10")> _
        Public Property Period10 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period11")> _
        Public Property Period11 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period12")> _
        Public Property Period12 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period13")> _
        Public Property Period13 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period14")> _
        Public Property Period14 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period15")> _
        Public Property Period15 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period16")> _
        Public Property Period16 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period17")> _
        Public Property Period17 As Double?

        <DataMember()> _
        <DTOFieldAttribute("Period18")> _
        Public Property Period18 As Double?

    End Class

    ''' <summary>
    ''' The top-level record for a budget-actuals result. Its rows sit in a child list that is tied
    ''' back to this object as parent.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")> _
    Public Class BudgetActualBaseDTO
        Inherits IxleVo.Common.Types.Data.CompanyBusinessDTO

        ''' <summary>
        ''' Starts as Nothing and is created only on the first read of BudgetActualsList. A
        ''' deserialized instance, built without running field initializers, still gets a list on
        ''' first access.
        ''' </summary>
        Private _budgetActualDTOList As BudgetActualsDTOList = Nothing
        <DataMember()> _
        <DTOField("CB Detail", SpecialProperties.SubResultSectionDisplay Or SpecialProperties.ChildList)> _
        Public ReadOnly Property BudgetActualsList As BudgetActualsDTOList
            Get
                ' The list is built with Me as owner, which runs the constructor that calls
                ' SetParent. Every caller then shares this one list instance, whether it reads
                ' BudgetActualsList or Children.
                If _budgetActualDTOList Is Nothing Then
                    _budgetActualDTOList = New BudgetActualsDTOList(Me)
                End If
                Return _budgetActualDTOList
            End Get
        End Property

        ''' <summary>
        ''' Children exposes the same list object as BudgetActualsList. The setter discards its
        ''' value, so assigning Children leaves the list unchanged; rows can only be changed through
        ''' the list's own contents.
        ''' </summary>
        Public Overrides Property Children() As Prilelia.DTO.Base.Core.IChildrenList
            Get
                Return BudgetActualsList
            End Get
            Set(ByVal value As Prilelia.DTO.Base.Core.IChildrenList)

            End Set
        End Property
        ''' <summary>
        ''' Unlike the child list, this has no lazy creation. It stays Nothing until a caller or the
        ''' serializer assigns it.
        ''' </summary>
        <DataMember()> _
        <DTOField("Download params", SpecialProperties:=SpecialProperties.CustomSubResult Or SpecialProperties.ComplexType)> _
        Public Property DownloadParams As BudgetActualsDownloadParams
    End Class

    ''' <summary>
    ''' Contains a Budget Master Record
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")> _
    Public Class BudgetActualsDTO
        Inherits PostingCodeActualsDTO

        ''' <summary>
        ''' Backing list for Budgets. It is created on demand by the getter, or replaced outright by
        ''' the setter.
        ''' </summary>
        Private _budgets As List(Of ActualsBudgetDTO)

        ''' <summary>
        ''' Each element is an ActualsBudgetDTO, which implements IArrayElement and therefore
        ''' carries its own ArrayOffset.
        ''' </summary>
        <DataMember()>
        <DTOFieldArray("Budgets", 18, SpecialProperties:=SpecialProperties.CustomSubResult)>
        Public Property Budgets() As List(Of ActualsBudgetDTO)
            Get
                ' The setter stores the caller's list reference as given. Assigning Nothing and
                ' then reading Budgets returns a new empty list rather than Nothing.
                If _budgets Is Nothing Then
                    _budgets = New List(Of ActualsBudgetDTO)
                End If
                Return _budgets
            End Get
            Set(ByVal value As List(Of ActualsBudgetDTO))
                _budgets = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' This holds the list of result DTO items
    ''' </summary>
    <CollectionDataContract(Namespace:="http://www.prilelia.example/IxleVo")> _
    Public Class BudgetActualsDTOList
        Inherits BusinessListBase(Of BudgetActualsDTO)
        Public Sub New(ByVal list As IList(Of BudgetActualsDTO))
            MyBase.New()
            Me.SetParent(Parent)
        End Sub
        Public Sub New()

        End Sub
        ''' <summary>
        ''' The constructor used by BudgetActualBaseDTO.BudgetActualsList. It passes the owner to
        ''' SetParent so the list knows which base record it belongs to.
        ''' </summary>
        Public Sub New(ByVal owner As BudgetActualBaseDTO)
            MyBase.New()
            Me.SetParent(owner)
        End Sub

    End Class

    ''' <summary>
    ''' One budget's figures inside a BudgetActualsDTO row. It adds a code and a description to the
    ''' amounts inherited from BudgetDetailDTO.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")> _
    Public Class ActualsBudgetDTO
        Inherits BudgetDetailDTO
        Implements Prilelia.DTO.Base.IArrayElement

        <DataMember()> _
        <DTOFieldAttribute("Budget Code", 4)> _
        Public Property BudgetCode As String

        <DataMember()> _
        <DTOFieldAttribute("Description", 32)> _
        Public Property Description As String

        ''' <summary>
        ''' A plain auto-property. This class neither assigns nor checks it, so its value depends
        ''' entirely on whoever builds the entry.
        ''' </summary>
        Public Property ArrayOffset As Integer Implements Prilelia.DTO.Base.IArrayElement.ArrayOffset

    End Class


    ''' <summary>
    ''' Keeps two independent BalancesDTO sets, base and foreign currency. It mirrors only the base
    ''' set as flat properties, each of which reads or writes BaseAmounts.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")> _
    Public Class BudgetDetailDTO
        Inherits Master.SageBusinessDTO

        ''' <summary>
        ''' Backing fields for the two balance sets. Both are filled lazily by their getters, so the
        ''' flat properties below can dereference BaseAmounts without a null check.
        ''' </summary>
        Private _baseAmounts As BalancesDTO
        Private _forAmounts As BalancesDTO

        ''' <summary>
        ''' BaseAmounts and the flat properties are all data members, so the same base figures
        ''' appear twice in the serialized form: once inside this object and once as top-level
        ''' members.
        ''' </summary>
        <DataMember()> _
        Public Property BaseAmounts As BalancesDTO
            Get
                ' Creating the object on first read means a getter on a fresh DTO returns Nothing
                ' for an unset figure instead of throwing.
                If _baseAmounts Is Nothing Then
                    _baseAmounts = New BalancesDTO()
                End If
                Return _baseAmounts
            End Get
            Set(ByVal value As BalancesDTO)
                _baseAmounts = value
            End Set
        End Property


        ''' <summary>
        ''' The foreign-currency set has no flat mirror properties, so its figures are reached only
        ''' through this property's BalancesDTO.
        ''' </summary>
        <DataMember()> _
        <DTOField("Budget Figures (foreign currency)", SpecialProperties:=SpecialProperties.CustomSubResult Or SpecialProperties.ComplexType)> _
        Public Property ForeignCurrencyAmounts As BalancesDTO
            Get
                If _forAmounts Is Nothing Then
                    _forAmounts = New BalancesDTO()
                End If
                Return _forAmounts
            End Get
            Set(ByVal value As BalancesDTO)
                _forAmounts = value
            End Set
        End Property


        ''' <summary>
        ''' This holds the amount related to the current period
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Current Period Movements For Entered Period")> _
        Public Property CurrentPeriodBalance As Double?
            Get
                ' Reading CurrentPeriodBalance on a new DTO creates BaseAmounts as a side effect
                ' and returns Nothing, because no value has been stored yet.
                Return Me.BaseAmounts.CurrentPeriodBalance
            End Get
            Set(ByVal value As Double?)
                ' All flat setters write into whichever object BaseAmounts currently holds. If a
                ' caller assigns a new BalancesDTO to BaseAmounts, every flat property immediately
                ' reflects that new object.
                Me.BaseAmounts.CurrentPeriodBalance = value
            End Set
        End Property
        ''' <summary>
        ''' This holds the Year to date total for the account
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Year to date movements")> _
        Public Property YearToDateBalance As Double?
            Get
                Return Me.BaseAmounts.YearToDateBalance
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.YearToDateBalance = value
            End Set
        End Property
        ''' <summary>
        ''' This holds the total for the year
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Year total")> _
        Public Property YearTotal As Double?
            Get
                Return Me.BaseAmounts.YearTotal
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.YearTotal = value
            End Set
        End Property
        ''' <summary>
        ''' This holds the current balance
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Current balance")> _
        Public Property CurrentBalance As Double?
            Get
                Return Me.BaseAmounts.CurrentBalance
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.CurrentBalance = value
            End Set
        End Property
        ''' <summary>
        ''' This holds the year opening balance
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Opening balance")> _
        Public Property OpeningYearBalance As Double?
            Get
                Return Me.BaseAmounts.OpeningYearBalance
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.OpeningYearBalance = value
            End Set
        End Property
        ''' <summary>
        ''' This holds the year closing balance
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Closing balance")> _
        Public Property ClosingYearBalance As Double?
            Get
                Return Me.BaseAmounts.ClosingYearBalance
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.ClosingYearBalance = value
            End Set
        End Property
        ''' <summary>
        ''' This holds the adjustment total
        ''' </summary>
        <DataMember()> _
        <DTOFieldAttribute("Adjustments")> _
        Public Property Adjustments As Double?
            Get
                Return Me.BaseAmounts.Adjustments
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Adjustments = value
            End Set
        End Property
        <DataMember()> _
        <DTOFieldAttribute("Period01")> _
        Public Property Period01 As Double?
            Get
                Return Me.BaseAmounts.Period01
            End Get
            Set(ByVal value As Double?)
                ' For example, setting Period01 to 125.5 on a new ActualsBudgetDTO creates
                ' BaseAmounts and stores 125.5 there. BaseAmounts.Period01 then reads 125.5, while
                ' ForeignCurrencyAmounts.Period01 stays Nothing.
                Me.BaseAmounts.Period01 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period02")> _
        Public Property Period02 As Double?
            Get
                Return Me.BaseAmounts.Period02
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period02 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period03")> _
        Public Property Period03 As Double?
            Get
                Return Me.BaseAmounts.Period03
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period03 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period04")> _
        Public Property Period04 As Double?
            Get
                Return Me.BaseAmounts.Period04
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period04 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period05")> _
        Public Property Period05 As Double?
            Get
                Return Me.BaseAmounts.Period05
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period05 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period06")> _
        Public Property Period06 As Double?
            Get
                Return Me.BaseAmounts.Period06
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period06 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period07")> _
        Public Property Period07 As Double?
            Get
                Return Me.BaseAmounts.Period07
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period07 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period08")> _
        Public Property Period08 As Double?
            Get
                Return Me.BaseAmounts.Period08
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period08 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period09")> _
        Public Property Period09 As Double?
            Get
                Return Me.BaseAmounts.Period09
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period09 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period10")> _
        Public Property Period10 As Double?
            Get
                Return Me.BaseAmounts.Period10
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period10 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period11")> _
        Public Property Period11 As Double?
            Get
                Return Me.BaseAmounts.Period11
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period11 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period12")> _
        Public Property Period12 As Double?
            Get
                Return Me.BaseAmounts.Period12
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period12 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period13")> _
        Public Property Period13 As Double?
            Get
                Return Me.BaseAmounts.Period13
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period13 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period14")> _
        Public Property Period14 As Double?
            Get
                Return Me.BaseAmounts.Period14
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period14 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period15")> _
        Public Property Period15 As Double?
            Get
                Return Me.BaseAmounts.Period15
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period15 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period16")> _
        Public Property Period16 As Double?
            Get
                Return Me.BaseAmounts.Period16
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period16 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period17")> _
        Public Property Period17 As Double?
            Get
                Return Me.BaseAmounts.Period17
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period17 = value
            End Set
        End Property

        <DataMember()> _
        <DTOFieldAttribute("Period18")> _
        Public Property Period18 As Double?
            Get
                ' Period18 is the last mirror. A new period would need both a slot in BalancesDTO
                ' and a matching pass-through property here.
                Return Me.BaseAmounts.Period18
            End Get
            Set(ByVal value As Double?)
                Me.BaseAmounts.Period18 = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A master record carrying only a budget code and description, with the same labels as
    ''' ActualsBudgetDTO. It has no amounts and no link to the detail types above.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")> _
    Public Class BudgetDTO
        Inherits IxleVo.Common.Types.Data.Master.MasterRecordDTO


        <DTOField("Budget Code", 4)> _
        <DataMember()> _
        Public Property BudgetCode As String
        <DTOField("Description", 32)> _
        <DataMember()> _
        Public Property Description As String
    End Class
End Namespace

''' <summary>
''' Declared outside the BudgetActuals namespace. Its DataContract gives no explicit namespace, so
''' it uses the serializer's default contract namespace.
''' </summary>
<DataContract()> _
Public Class AgedDebtorsParameters
    Public Sub New()
        ' New Date(3) {} gives upper bound 3, which is four elements at indices 0 to 3, each
        ' starting as the default Date. The serializer does not run this constructor, so a
        ' deserialized instance gets PeriodDates only from the payload.
        PeriodDates = New Date(3) {}
    End Sub

    ''' <summary>
    ''' RetrospectiveDate and UseRetrospectiveDate are independent members. Nothing here requires a
    ''' date when the flag is True or clears the date when it is False.
    ''' </summary>
    <DataMember()> _
    Public Property RetrospectiveDate As Date?
    <DataMember()> _
    Public Property UseInvoiceDate As Boolean
    <DataMember()> _
    Public Property UseRetrospectiveDate As Boolean
    ''' <summary>
    ''' Start and end accounts are free strings. This class does not check that either is set or
    ''' that start sorts before end.
    ''' </summary>
    <DataMember()> _
    Public Property EndAccount As String
    <DataMember()> _
    Public Property StartAccount As String
    <DataMember()> _
    Public Property PeriodDates As Date()

    ''' <summary>
    ''' A plain flag stored with no default logic, so it starts False.
    ''' </summary>
    <DataMember()> _
    Public Property ReverseOrderDate As Boolean
End Class
