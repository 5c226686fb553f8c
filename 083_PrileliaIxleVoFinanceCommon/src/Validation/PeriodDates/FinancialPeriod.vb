' Holds a financial year and period pair for the period validators. InPeriodRange is a PeriodRange
' copy that adds the InRange flag set by ValidPeriod's range checks.
Imports Prilelia.IxleVo.Common.Core

Namespace Validation.PeriodDates
    
    ''' <summary>
    ''' A period within a financial year.
    ''' </summary>
    Public Class FinancialPeriod
        Private _financialYear As System.Int16
        Public Property FinancialYear() As System.Int16
            Get
                Return Me._financialYear
            End Get
            Set(ByVal value As System.Int16)
                _financialYear = value
            End Set
        End Property

        Private _period As System.Int16
        Public Property Period() As System.Int16
            Get
                Return Me._period
            End Get
            Set(ByVal value As System.Int16)
                _period = value
            End Set
        End Property

        Public Sub New()

        End Sub
        ''' <summary>
        ''' A year below 1900 is taken as two digits and widened by ValidPeriod.ConvertToCentury;
        ''' for example, 24 gives 2024 and 75 gives 1975. The parameterless constructor and the
        ''' property setters store years unchanged.
        ''' </summary>
        Public Sub New(ByVal period As Int16, ByVal finYear As Int16)
            _period = period
            If finYear < 1900 Then
                _financialYear = ValidPeriod.ConvertToCentury(finYear)
            Else
                _financialYear = finYear
            End If

        End Sub

    End Class


    Public Class InPeriodRange
        Inherits PeriodRange

        Private _InRange As Boolean
        Public Property InRange() As Boolean
            Get
                Return Me._InRange
            End Get
            Set(ByVal value As Boolean)
                _InRange = value
            End Set
        End Property

        ''' <summary>
        ''' ValidPeriod uses this to wrap the range it computed before setting InRange.
        ''' </summary>
        Public Sub New(ByVal copyFrom As PeriodRange)
            MyBase.New(copyFrom)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

End Namespace
