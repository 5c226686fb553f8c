' Holds one journal header for data-contract transfer and owns its detail lines. The lines live in
' a lazily built NLJournalDetailList, which Details and Children also return. CreateDetail adds a
' line that is already linked back to this header. The six totals, EnteredPeriod and
' RecordExistsAction have no DataMember, so the contract leaves them out. Equals checks the base
' fields and then a fixed set of header fields.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Common.Types.Data.Master.NameAddress
Imports Prilelia.IxleVo.Common.Types.Enums
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Types


Namespace GL
    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class NLJournalDTO
        Inherits FinancialTransItemDTO

        ''' <summary>
        ''' Builds a detail line, points its NLJournalDTO back at this header and appends it to the
        ''' detail list, so the caller gets a line that is already attached. Each call adds a
        ''' separate line.
        ''' </summary>
        Public Overrides Function CreateDetail() As IFinancialTransDetail

            Dim detail As New NLJournalDetailDTO()
            detail.NLJournalDTO = Me

            Me.NLJournalDetailList.Add(detail)

            Return detail
        End Function

        <DTOField("Journal Number", 10),
        DataMember>
        Public Overrides Property ItemNo As String

        ''' <summary>
        ''' Account and Batch are overridden without DataMember or DTOField, so the data contract
        ''' does not carry them.
        ''' </summary>
        Public Overrides Property Account As String

        Public Overrides Property Batch As IFinancialBatch

        Public Property RecordExistsAction As RecordExistsAction

        Private _nlJournalDetailList As NLJournalDetailList = Nothing

        <DTOField("Journal Detail", SpecialProperties.ChildSequenced), DataMember>
        Public Property NLJournalDetailList As NLJournalDetailList
            Get
                ' Assigning Nothing through the setter does not leave the property empty: the next
                ' read builds a fresh, empty list with this header as its parent.
                If _nlJournalDetailList Is Nothing Then _nlJournalDetailList = New NLJournalDetailList(Me)
                Return _nlJournalDetailList
            End Get
            Set(value As NLJournalDetailList)
                _nlJournalDetailList = value
            End Set
        End Property

        Public Overrides ReadOnly Property Details As IEnumerable(Of IFinancialTransDetail)
            Get
                ' Reads through NLJournalDetailList, so the list is built on first use and never
                ' Nothing.
                Return NLJournalDetailList
            End Get
        End Property

        <DTOField("Action Indicator", 3), DataMember>
        Public Property ActionIndicator As String

        <DTOField("Group Indicator", 1), DataMember>
        Public Property GroupIndicator As String

        <DTOField("Expiry Date"), DataMember>
        Public Property ExpiryDate As DateTime?

        <DTOField("DA0583 Extended Text (Single line)", 300), DataMember>
        Public Property ExtendedLongText As String

        <DTOField("Journal Type"), DataMember>
        Public Property JournalType As String

        <DTOField("Journal Description", 20), DataMember>
        Public Property Description As String

        <DTOField("InterCompany flag", 60), DataMember>
        Public Property IntercompanyFlag As String

        Public Property TotalCreditsCurrency As Double '(Totals from the detail records, need to be stored seperately )

        Public Property TotalDebitsCurrency As Double

        Public Property TotalCreditsBase As Double

        Public Property TotalDebitsBase As Double

        Public Property TotalCreditsTrans As Double

        Public Property TotalDebitsTrans As Double

        <DTOField("Hold Indicator", 1), DataMember>
        Public Property HoldIndicator As String

        <DTOField("Source 1", 24), DataMember>
        Public Property Source1 As String

        <DTOField("Source 2", 24), DataMember>
        Public Property Source2 As String

        <DTOField("Year Indicator", 1), DataMember>
        Public Property YearIndicator As String

        <DTOField("Transaction Group", 10), DataMember()>
        Public Property TransactionGroup As String

        ''' <summary>
        ''' TransYear is overridden only to mark it fixed-length through DTOFieldOverride.
        ''' </summary>
        <DTOFieldOverride(Attributes.OverrideType.FixedLength, True)>
        Public Overrides Property TransYear As String

        Public Property EnteredPeriod As String

        Public Overrides Property Children As IChildrenList
            Get
                Return NLJournalDetailList
            End Get
            Set(value As IChildrenList)
                ' The child collection cannot be swapped through this interface view; replace it
                ' through NLJournalDetailList instead.
                Throw New NotSupportedException()
            End Set
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            ' A mismatch in the base fields returns False before any field of this class is
            ' examined.
            If Not MyBase.Equals(obj) Then Return False
            Dim other As NLJournalDTO = CType(obj, NLJournalDTO)

            ' Each check returns False at the first differing field. The doubles below are
            ' compared exactly, so a total of 0.1 + 0.2 does not equal one of 0.3.
            If Not ActionIndicator = other.ActionIndicator Then Return False
            If Not GroupIndicator = other.GroupIndicator Then Return False
            ' Nullable.Equals treats two missing expiry dates as equal and a missing date against
            ' a set one as different.
            If Not Nullable.Equals(ExpiryDate, other.ExpiryDate) Then Return False
            If Not JournalType = other.JournalType Then Return False
            If Not Description = other.Description Then Return False
            If Not IntercompanyFlag = other.IntercompanyFlag Then Return False
            If Not TotalCreditsCurrency = other.TotalCreditsCurrency Then Return False
            If Not TotalDebitsCurrency = other.TotalDebitsCurrency Then Return False
            If Not TotalCreditsBase = other.TotalCreditsBase Then Return False
            If Not TotalDebitsBase = other.TotalDebitsBase Then Return False
            If Not HoldIndicator = other.HoldIndicator Then Return False
            If Not Source1 = other.Source1 Then Return False
            If Not Source2 = other.Source2 Then Return False
            If Not YearIndicator = other.YearIndicator Then Return False
            ' ItemNo, TransactionGroup, TransYear, EnteredPeriod, the Trans totals,
            ' RoundingDifference and the detail lines are not compared here, so headers differing
            ' only in those count as equal unless the base comparison covers them.
            If Not ExtendedLongText = other.ExtendedLongText Then Return False
            Return True
        End Function

        ''' <summary>
        ''' This is used to record where any rounding has taken place
        ''' </summary>
        ''' <remarks>Used when we have a payroll with multiple cost centres, VAT, and net pay</remarks>
        Public Property RoundingDifference As Double = 0

    End Class

End Namespace
