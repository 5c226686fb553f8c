' Keeps eighteen period amounts with an opening balance, adjustment and description. Totals sum
' the array from slot 0 up to a given period or LastPeriod, rounding to a whole number after every
' add, and ClosingBalance adds the opening balance. CopyFrom and Reset walk all eighteen slots;
' AnyRequired reports whether any value is set.
Namespace Data.GL

    Public Class PeriodFigures

#Region "Constructors"

        Public Sub New()
            ' Eighteen slots, indices 0 to 17; the fixed loops below assume this size, so a
            ' shorter array assigned later makes them throw.
            PeriodAmounts = New Double(17) {}
        End Sub

#End Region

#Region "Properties"

        Public Property Description As String
        Public Property LastPeriod As Integer?
        Public Property IsDataSet As Boolean
        Public Property DecPlaces As Integer?
        Public Property AdjustmentPeriod As Double?
        Public Property OpeningBalance As Double?
        Public Property PeriodIndex As Integer
        Public Property PeriodAmount As Double

        Public ReadOnly Property ClosingBalance As Double
            Get
                ' Needs OpeningBalance set: Nothing plus a Double gives Nothing and .Value then
                ' throws; e.g. YearTotal 120 with opening 30.4 gives 150.
                Return Math.Round((YearTotal() + OpeningBalance).Value)
            End Get
        End Property

        Public Property PeriodAmounts As Double()

        Default Public ReadOnly Property YTDTotal(ByVal iCurrentPeriod As Integer) As Double
            Get
                Dim dTotal As Double = 0
                ' Rounds after each add, so 1.4 then 1.4 gives 2, not the 3 of rounding the sum;
                ' Math.Round sends halves to even. Periods past 18 throw.
                For i As Integer = 0 To iCurrentPeriod - 1
                    dTotal = Math.Round(dTotal + PeriodAmounts(i))
                Next
                Return dTotal
            End Get
        End Property

#End Region

#Region "Methods"

        Public Function YearTotal() As Double
            Dim dTotal As Double = 0
            ' No LastPeriod gives 0, and LastPeriod 0 runs no iterations.
            If LastPeriod.HasValue Then
                For i As Integer = 0 To (LastPeriod - 1).Value
                    dTotal = Math.Round(dTotal + PeriodAmounts(i))
                Next
            End If
            Return dTotal
        End Function

        Public Sub CopyFrom(ByRef oPeriodFigures As PeriodFigures)
            With oPeriodFigures
                For i As Integer = 0 To 17
                    .PeriodIndex = i
                    PeriodIndex = .PeriodIndex
                    PeriodAmount = .PeriodAmount
                    PeriodAmounts(i) = .PeriodAmounts(i)
                Next
                OpeningBalance = .OpeningBalance
                AdjustmentPeriod = .AdjustmentPeriod
                IsDataSet = .IsDataSet
                DecPlaces = .DecPlaces
                LastPeriod = .LastPeriod
                Description = .Description
            End With
        End Sub

        Public Sub Reset()
            For i As Integer = 0 To 17
                PeriodIndex = i
                PeriodAmount = 0
                PeriodAmounts(i) = 0
            Next
            OpeningBalance = 0
            AdjustmentPeriod = 0
            ' LastPeriod and DecPlaces keep their values.
            Description = String.Empty
            IsDataSet = False
        End Sub

        Public Sub DebugPrint()
            Dim sb As New System.Text.StringBuilder
            sb = New System.Text.StringBuilder(String.Empty)
            For i As Integer = 0 To 17
                PeriodIndex = i
                sb.Append("Period Amount:" & CStr(PeriodAmount) & " ")
            Next
        End Sub

        Public ReadOnly Property AnyRequired As Boolean
            Get
                ' Or does not short-circuit, so YearTotal always runs; a zero OpeningBalance still
                ' counts because only HasValue is tested.
                Dim bRequired As Boolean = CBool(AdjustmentPeriod.GetValueOrDefault() <> 0 Or OpeningBalance.HasValue Or Not String.IsNullOrWhiteSpace(Description) Or Not YearTotal().Equals(0.0))
                If Not bRequired Then
                    ' Catches amounts the total misses, such as 5 and -5 netting to 0 or slots
                    ' beyond LastPeriod.
                    For i As Integer = 0 To 17
                        If Not PeriodAmounts(i).Equals(0.0) Then
                            bRequired = True
                        End If
                    Next
                End If
                Return bRequired
            End Get
        End Property

#End Region

    End Class

End Namespace
