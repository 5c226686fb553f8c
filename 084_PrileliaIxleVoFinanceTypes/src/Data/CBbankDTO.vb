' Holds one record as plain auto-implemented properties, with no methods, validation or derived
' values, so every value is whatever the code filling it assigns. Until assigned, String members
' are Nothing and Double and Integer members are 0.
Imports System

Namespace Data

''' <summary>
''' Used to hold data relating to the CBbank Table
''' </summary>
Public Class CBBankDTO

#Region " Properties "

    Public Property Account As String
    Public Property Address1 As String
    Public Property Address2 As String
    Public Property Address3 As String
    Public Property Address4 As String
    Public Property Analysis1 As String
    Public Property Analysis2 As String
    Public Property Analysis3 As String
    ''' <summary>
    ''' CBbalance, LastStatBal and OpenYearBal are separate Doubles. Nothing here recomputes them
    ''' from the numbered movement slots, so any agreement between them rests with the code that
    ''' sets them. As binary floating point, sums such as 0.1 + 0.2 do not give exactly 0.3.
    ''' </summary>
    Public Property CBbalance As Double
    Public Property Currency As String
    Public Property LastStatBal As Double
    Public Property Name As String
    ''' <summary>
    ''' This is the only Integer member, and nothing in the class advances it.
    ''' </summary>
    Public Property NextTranNo As Integer
    ''' <summary>
    ''' This is the first of 18 separate slots, 01 to 18, not an array. Code that walks them must
    ''' name each one or use reflection, and adding a 19th means adding a new property.
    ''' </summary>
    Public Property NextYearNoves01 As Double
    Public Property NextYearNoves02 As Double
    Public Property NextYearNoves03 As Double
    Public Property NextYearNoves04 As Double
    Public Property NextYearNoves05 As Double
    Public Property NextYearNoves06 As Double
    Public Property NextYearNoves07 As Double
    Public Property NextYearNoves08 As Double
    Public Property NextYearNoves09 As Double
    Public Property NextYearNoves10 As Double
    Public Property NextYearNoves11 As Double
    Public Property NextYearNoves12 As Double
    Public Property NextYearNoves13 As Double
    Public Property NextYearNoves14 As Double
    Public Property NextYearNoves15 As Double
    Public Property NextYearNoves16 As Double
    Public Property NextYearNoves17 As Double
    Public Property NextYearNoves18 As Double
    Public Property NLBankCharge As String
    Public Property NlCode As String
    Public Property NlExchange As String
    Public Property OpenYearBal As Double
    Public Property OurAccNo As String
    Public Property PaySuspense As String
    ''' <summary>
    ''' This block follows the same 18-slot layout as NextYearNoves. Matching suffixes are the only
    ''' link between the two blocks, since no code here relates them.
    ''' </summary>
    Public Property PeriodMoves01 As Double
    Public Property PeriodMoves02 As Double
    Public Property PeriodMoves03 As Double
    Public Property PeriodMoves04 As Double
    Public Property PeriodMoves05 As Double
    Public Property PeriodMoves06 As Double
    Public Property PeriodMoves07 As Double
    Public Property PeriodMoves08 As Double
    Public Property PeriodMoves09 As Double
    Public Property PeriodMoves10 As Double
    Public Property PeriodMoves11 As Double
    Public Property PeriodMoves12 As Double
    Public Property PeriodMoves13 As Double
    Public Property PeriodMoves14 As Double
    Public Property PeriodMoves15 As Double
    Public Property PeriodMoves16 As Double
    Public Property PeriodMoves17 As Double
    Public Property PeriodMoves18 As Double
    ''' <summary>
    ''' This is a third 18-slot block. A total over 01 to 18 exists only if a caller adds the slots,
    ''' because the class stores no totals.
    ''' </summary>
    Public Property PriorYearMoves01 As Double
    Public Property PriorYearMoves02 As Double
    Public Property PriorYearMoves03 As Double
    Public Property PriorYearMoves04 As Double
    Public Property PriorYearMoves05 As Double
    Public Property PriorYearMoves06 As Double
    Public Property PriorYearMoves07 As Double
    Public Property PriorYearMoves08 As Double
    Public Property PriorYearMoves09 As Double
    Public Property PriorYearMoves10 As Double
    Public Property PriorYearMoves11 As Double
    Public Property PriorYearMoves12 As Double
    Public Property PriorYearMoves13 As Double
    Public Property PriorYearMoves14 As Double
    Public Property PriorYearMoves15 As Double
    Public Property PriorYearMoves16 As Double
    Public Property PriorYearMoves17 As Double
    Public Property PriorYearMoves18 As Double
    Public Property RecSuspense As String
    ''' <summary>
    ''' SortCode, like OurAccNo and Telephone, is a String, so leading zeros and separators are kept
    ''' as given rather than lost to numeric conversion.
    ''' </summary>
    Public Property SortCode As String
    Public Property spare As String
    Public Property Telephone As String


#End Region

End Class

End Namespace
