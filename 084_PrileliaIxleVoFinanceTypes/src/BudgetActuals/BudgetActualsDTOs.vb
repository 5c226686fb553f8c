' Data contracts for budget-versus-actuals work: budget browse rows, ledger transactions,
' adjustment postings that carry their original transaction, range filters and download
' parameters. Most reference-typed properties are created lazily in their getters, so those
' getters never return Nothing. PostingTransactionBaseDTO owns a NewTransactionList of
' PostingTransactionDTO items and exposes it as its Children. It sets itself as the list's parent
' both when it creates the list and when one is assigned. PostingTransactionDTO.CopyFrom hands the
' nested original transaction to TransactionDTO.CopyFrom, so a field added to either class must
' also be added to the matching CopyFrom.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports System.ComponentModel
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace BudgetActuals

    ''' <summary>
    ''' Plain pair of budget code and description; unlike the transaction types, it does not derive
    ''' from MainBusinessDTO and has no parent or children.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Class BudgetBrowseDTO


        <DataMember()>
        <DTOField("Budget Code", 4)>
        Public Property BudgetCode As String
        <DataMember()>
        <DTOField("Description", 32)>
        Public Property Description As String

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Lets callers build a row in one expression, for example New BudgetBrowseDTO(code, text)
        ''' when filling a browse list.
        ''' </summary>
        Public Sub New(ByVal budget As String, ByVal desc As String)
            BudgetCode = budget
            Description = desc
        End Sub

    End Class

    ''' <summary>
    ''' Holds the original ledger transaction, with "Orig" Description labels on several fields; the
    ''' Overridable members let a subclass change how those values are stored or presented.
    ''' </summary>
    <DataContract>
    Public Class TransactionDTO
        Inherits MainBusinessDTO

        Public Sub New()

        End Sub



        <DataMember()>
        <DTOField("Batch reference")>
        Public Property BatchReference As String
        <DataMember()>
        <DTOField("Transaction group")>
        <Description("Orig Trans Group")>
        Public Property TransactionGroup As String
        <DataMember()>
        <DTOField("VAT Code")>
        Public Property VATCode As String
        <DataMember()>
        <DTOField("Description")>
        <Description("Orig Description")>
        Public Overridable Property Description As String
        ''' <summary>
        ''' The dates are nullable, so a missing date stays Nothing instead of becoming
        ''' Date.MinValue.
        ''' </summary>
        <DataMember()>
        <DTOField("Journal date")>
        Public Property JournalDate As Date?
        <DataMember()>
        <DTOField("Origin")>
        <Description("Orig Origin")>
        Public Property Origin As String
        <DataMember()>
        <DTOField("Posted date")>
        Public Property PostedDate As Date?
        <DataMember()>
        <DTOField("Transaction date")>
        Public Property TransactionDate As Date?
        ''' <summary>
        ''' Nullable amount: Nothing means no value was supplied, which is different from a zero
        ''' transaction.
        ''' </summary>
        <DataMember()>
        <DTOField("Transaction value")>
        <Description("Orig Amount")>
        Public Overridable Property TransactionValue As Double?
        <DataMember()>
        <DTOField("Journal number")>
        <Description("Original Journal No")>
        Public Property JournalNumber As String
        ''' <summary>
        ''' Year and period are strings, so any comparison on them is textual rather than numeric.
        ''' </summary>
        <DataMember()>
        <DTOField("Transaction year")>
        Public Property TransactionYear As String
        <DataMember()>
        <DTOField("Transaction period")>
        Public Property TransactionPeriod As String
        <DataMember()>
        <DTOField("Analysis 3")>
        <Description("Analysis3")>
        Public Overridable Property Analysis3 As String
        <DataMember()>
        <DTOField("Analysis 2")>
        <Description("Analysis2")>
        Public Overridable Property Analysis2 As String
        <DataMember()>
        <DTOField("Analysis 1")>
        <Description("Analysis1")>
        Public Overridable Property Analysis1 As String
        <DataMember()>
        <DTOField("Posting code")>
        <Description("From Posting Code")>
        Public Overridable Property PostingCode As String

        ''' <summary>
        ''' Copies every property declared in this class one by one; members inherited from
        ''' MainBusinessDTO are not copied. Overridable properties are read and written through any
        ''' overrides on both objects. Passing Nothing fails on the first property read.
        ''' </summary>
        Public Sub CopyFrom(dto As TransactionDTO)
            BatchReference = dto.BatchReference
            TransactionGroup = dto.TransactionGroup
            VATCode = dto.VATCode
            Description = dto.Description
            JournalDate = dto.JournalDate
            Origin = dto.Origin
            PostedDate = dto.PostedDate
            TransactionDate = dto.TransactionDate
            TransactionValue = dto.TransactionValue
            JournalNumber = dto.JournalNumber
            TransactionYear = dto.TransactionYear
            TransactionPeriod = dto.TransactionPeriod
            Analysis3 = dto.Analysis3
            Analysis2 = dto.Analysis2
            Analysis1 = dto.Analysis1
            PostingCode = dto.PostingCode

        End Sub

    End Class

    ''' <summary>
    ''' An adjustment entry: its own posting code, analysis codes, amount and description describe
    ''' the adjustment, while ActualTransactionDTO carries the transaction being adjusted.
    ''' </summary>
    <DataContract>
    Public Class PostingTransactionDTO
        Inherits MainBusinessDTO


        Public Sub New()

        End Sub

        <DataMember()>
        <DTOField("Adjustment Posting code")>
        <Description("Nomial Code")>
        Public Property PostingCode As String

        <DataMember()>
        <DTOField("Adjustment Analysis 1")>
        Public Property Analysis1 As String

        <DataMember()>
        <DTOField("Adjustment Analysis 2")>
        Public Property Analysis2 As String

        <DataMember()>
        <DTOField("Adjustment Analysis 3")>
        Public Property Analysis3 As String

        <DataMember()>
        <DTOField("Adjustment Amount")>
        <Description("Adjustment")>
        Public Property TransactionValue As Double?

        <DataMember()>
        <DTOField("Adjustment Description")>
        <Description("Description")>
        Public Property Description As String


        ''' <summary>
        ''' Backing field for ActualTransactionDTO; it stays Nothing until the getter first runs.
        ''' </summary>
        Dim _transactionDto As TransactionDTO
        <DataMember()>
        <DTOField("Original transaction data", specialproperties:=SpecialProperties.Transaction Or SpecialProperties.ComplexType)>
        Public Property ActualTransactionDTO As TransactionDTO
            Get
                ' Creating the object on first read lets CopyFrom and callers dereference it
                ' without a null check. Assigning Nothing only means the next read gets a fresh,
                ' empty TransactionDTO.
                If _transactionDto Is Nothing Then
                    _transactionDto = New TransactionDTO
                End If
                Return _transactionDto
            End Get
            Set(value As TransactionDTO)
                _transactionDto = value
            End Set
        End Property

        ''' <summary>
        ''' Copies the adjustment fields, then copies the source's original transaction values into
        ''' this object's own ActualTransactionDTO instead of sharing the source's instance, so
        ''' later edits to one do not change the other. Reading dto.ActualTransactionDTO also
        ''' creates an empty one on the source if it had none.
        ''' </summary>
        Public Sub CopyFrom(dto As PostingTransactionDTO)
            PostingCode = dto.PostingCode
            Analysis1 = dto.Analysis1
            Analysis2 = dto.Analysis2
            Analysis3 = dto.Analysis3
            TransactionValue = dto.TransactionValue
            Description = dto.Description
            ActualTransactionDTO.CopyFrom(dto.ActualTransactionDTO)
        End Sub

    End Class

    ''' <summary>
    ''' Adds no members; it is a separate type that keeps all of PostingTransactionDTO's fields and
    ''' CopyFrom behaviour.
    ''' </summary>
    <DataContract>
    Public Class TrialAdjustmentDTO
        Inherits PostingTransactionDTO


        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Collection of adjustment postings. The parent constructor records the owning DTO through
    ''' SetParent; the parameterless one leaves the parent unset until an owner assigns it.
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Class NewTransactionList
        Inherits BusinessListBase(Of PostingTransactionDTO)

        Public Sub New(parent As MainBusinessDTO)
            SetParent(parent)
        End Sub

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Root object for a batch of adjustment postings, with KnownType naming MainBusinessDTO for
    ''' the serializer.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    <KnownType(GetType(MainBusinessDTO))>
    Public Class PostingTransactionBaseDTO
        Inherits MainBusinessDTO


        Public Sub New()

        End Sub

        ''' <summary>
        ''' Marked as a CollectionList so DTOField consumers treat it as the child collection rather
        ''' than a scalar field.
        ''' </summary>
        <DataMember()>
        <DTOField("Transaction DTO", SpecialProperties.CollectionList)>
        Public Property NewTransactionList As NewTransactionList
            Get
                ' A lazily created list gets Me as its parent straight away.
                If _newTransactionList Is Nothing Then
                    _newTransactionList = New NewTransactionList(Me)
                End If
                Return _newTransactionList
            End Get
            Set(value As NewTransactionList)
                ' A list built elsewhere, such as one created with the parameterless constructor,
                ' is re-parented here so its owner always points back to this DTO.
                _newTransactionList = value
                _newTransactionList.SetParent(Me)
            End Set
        End Property

        Private _newTransactionList As NewTransactionList

        ''' <summary>
        ''' Children returns the same list as NewTransactionList, and its setter ignores the value;
        ''' the list can only be replaced through NewTransactionList.
        ''' </summary>
        Public Overrides Property Children As IChildrenList
            Get
                Return NewTransactionList
            End Get
            Set(value As IChildrenList)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Filter criteria for selecting transactions: start and end pairs bound the period, account
    ''' code, cost centre and post code, alongside a year, a transaction group and an optional list
    ''' of codes.
    ''' </summary>
    <DataContract()>
    Public Class TransactionRange

        Private _colCodeList As List(Of CodeListItem)
        <DataMember()>
        Public Property CodeListType As CodeListType


        <DataMember()>
        Public Property CodeList As List(Of CodeListItem)
            Get
                ' Created on first read, so callers can Add codes without checking for Nothing.
                If _colCodeList Is Nothing Then _colCodeList = New List(Of CodeListItem)
                Return _colCodeList
            End Get
            Set(value As List(Of CodeListItem))
                _colCodeList = value
            End Set
        End Property

        <DataMember()>
        Public Property EndTransPeriod As String
        <DataMember()>
        Public Property StartTransPeriod As String
        <DataMember()>
        Public Property TransactionGroup As String
        <DataMember()>
        Public Property NLYear As String
        <DataMember()>
        Public Property EndAccountCode As String
        <DataMember()>
        Public Property StartAccountCode As String
        <DataMember()>
        Public Property EndCostCentre As String
        <DataMember()>
        Public Property StartCostCentre As String
        <DataMember()>
        Public Property EndPostCode As String
        <DataMember()>
        Public Property StartPostCode As String

    End Class

    <DataContract()>
    Public Class KeyValueDTO

        Public Sub New()

        End Sub


        Public Sub New(ByVal key As String, ByVal value As String)

            Me.Key = key
            Me.Value = value

        End Sub


        <DataMember()>
        Public Property Key As String
        <DataMember()>
        Public Property Value As String

    End Class

    <DataContract()>
    Public Class CodeListItem

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Position is kept next to each code so a receiver can rebuild the order of the codes.
        ''' </summary>
        <DataMember()>
        Public Property Code As String
        <DataMember()>
        Public Property Position As Integer
    End Class


    ''' <summary>
    ''' Download parameters that add a list of budget codes to the inherited
    ''' PostingCodeActualsParams.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Class BudgetActualsDownloadParams
        Inherits PostingCodeActualsParams

        Dim _budgets As List(Of String)
        <DataMember()>
        Public Property Budgets As List(Of String)
            Get
                ' Lazily created so a caller can Add budget codes straight after construction.
                If _budgets Is Nothing Then _budgets = New List(Of String)
                Return _budgets
            End Get
            Set(value As List(Of String))
                _budgets = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A posting code with three yearly balance sets: current, previous and future year.
    ''' </summary>
    Public Class PostingCodeActualsDTO
        Inherits PostingCodeDTO

        Dim _currentYearActuals As BalancesDTO
        ''' <summary>
        ''' Flagged as a Balance and ComplexType so DTOField consumers handle it as a nested balance
        ''' object rather than a single value.
        ''' </summary>
        <DataMember()>
        <DTOField("Current Year Actuals", SpecialProperties:=SpecialProperties.Balance Or SpecialProperties.ComplexType)>
        Public Property CurrentYearActuals As BalancesDTO
            Get
                ' Each BalancesDTO is created on first read, so an unset year reads as an empty
                ' balance set rather than Nothing.
                If _currentYearActuals Is Nothing Then _currentYearActuals = New BalancesDTO
                Return _currentYearActuals
            End Get
            Set(value As BalancesDTO)
                _currentYearActuals = value
            End Set
        End Property

        Dim _previousYearActuals As BalancesDTO
        <DataMember()>
        <DTOField("Previous Year Actuals", SpecialProperties:=SpecialProperties.Balance Or SpecialProperties.ComplexType)>
        Public Property PreviousYearActuals As BalancesDTO
            Get
                If _previousYearActuals Is Nothing Then _previousYearActuals = New BalancesDTO
                Return _previousYearActuals
            End Get
            Set(value As BalancesDTO)
                _previousYearActuals = value
            End Set
        End Property

        Dim _futureYearActuals As BalancesDTO
        <DataMember()>
        <DTOField("Future Year Actuals", SpecialProperties:=SpecialProperties.Balance Or SpecialProperties.ComplexType)>
        Public Property FutureYearActuals As BalancesDTO
            Get
                If _futureYearActuals Is Nothing Then _futureYearActuals = New BalancesDTO
                Return _futureYearActuals
            End Get
            Set(value As BalancesDTO)
                _futureYearActuals = value
            End Set
        End Property
    End Class


End Namespace
