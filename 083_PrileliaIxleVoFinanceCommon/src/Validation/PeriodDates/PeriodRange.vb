' Holds a span of time as both calendar dates and financial periods, with no checks tying the two
' together.
Namespace Validation.PeriodDates
  Public Class PeriodRange
    Private _StartDate As DateTime
    Private _EndDate As DateTime
    Private _StartPeriod As FinancialPeriod
    Private _EndPeriod As FinancialPeriod

    Public Property StartDate() As DateTime
      Get
        Return _StartDate
      End Get
      Set(ByVal Value As DateTime)
        _StartDate = Value
      End Set
    End Property

    Public Property EndDate() As DateTime
      Get
        Return _EndDate
      End Get
      Set(ByVal Value As DateTime)
        _EndDate = Value
      End Set
    End Property

    Public Property StartPeriod() As FinancialPeriod
      Get
        Return _StartPeriod
      End Get
      Set(ByVal Value As FinancialPeriod)
        _StartPeriod = Value
      End Set
    End Property

    Public Property EndPeriod() As FinancialPeriod
      Get
        Return _EndPeriod
      End Get
      Set(ByVal Value As FinancialPeriod)
        _EndPeriod = Value
      End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies all four values from another range. Passing Nothing throws NullReferenceException at
    ''' the With block.
    ''' </summary>
    Public Sub New(copyFrom As PeriodRange)
      With copyFrom
        StartDate = .StartDate
        EndDate = .EndDate
        StartPeriod = .StartPeriod
        EndPeriod = .EndPeriod
      End With
    End Sub

  End Class
End Namespace
