' Holds a GL code's current balance and six sets of period figures: actuals for last, this and
' next year, each in a plain form and a Rep form. The figure sets are exposed read-only, so
' callers change their contents rather than replace them. CopyFrom copies another instance's six
' sets into this one's, matching each set to its counterpart. CurrentBalance is the only value
' with a setter.
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL
''' <summary>
''' Bundles the period and year movements for the GLCode.  Used as a parameter in
''' IGLCodeMasterDAO.GetGLCodeBalances
''' </summary>
''' <remarks></remarks>
Public Class GLCodeBalances
    Private _code As String
    Private _thisYearActuals As clsPeriodFigures
    Private _nextYearActuals As clsPeriodFigures
    Private _thisYearActualsRep As clsPeriodFigures
    Private _nextYearActualsRep As clsPeriodFigures
    Private _lastYearActualsRep As clsPeriodFigures
    Private _lastYearActuals As clsPeriodFigures
    Private _currentBalance As Double

    Public Property CurrentBalance() As Double
        Get
            Return _currentBalance
        End Get
        Set(ByVal value As Double)
            _currentBalance = value
        End Set
    End Property

    Public ReadOnly Property ThisYearActuals() As clsPeriodFigures
        Get
            Return _thisYearActuals
        End Get
    End Property

    Public ReadOnly Property NextYearActuals() As clsPeriodFigures
        Get
            Return _nextYearActuals
        End Get
    End Property

    Public ReadOnly Property LastYearActuals() As clsPeriodFigures
        Get
            Return _lastYearActuals
        End Get
    End Property

    Public ReadOnly Property ThisYearActualsRep() As clsPeriodFigures
        Get
            Return _thisYearActualsRep
        End Get
    End Property

    Public ReadOnly Property NextYearActualsRep() As clsPeriodFigures
        Get
            Return _nextYearActualsRep
        End Get
    End Property

    Public ReadOnly Property LastYearActualsRep() As clsPeriodFigures
        Get
            Return _lastYearActualsRep
        End Get
    End Property

    ''' <summary>
    ''' Only the six period-figure sets are transferred, by calling each target set's CopyFrom with
    ''' the matching source set. CurrentBalance is not copied. fromBalances must not be Nothing.
    ''' </summary>
    Public Sub CopyFrom(ByVal fromBalances As GLCodeBalances)
        With fromBalances
            Me.ThisYearActuals.CopyFrom(.ThisYearActuals)
            Me.LastYearActuals.CopyFrom(.LastYearActuals)
            Me.NextYearActuals.CopyFrom(.NextYearActuals)

            Me.ThisYearActualsRep.CopyFrom(.ThisYearActualsRep)
            Me.LastYearActualsRep.CopyFrom(.LastYearActualsRep)
            Me.NextYearActualsRep.CopyFrom(.NextYearActualsRep)
        End With
    End Sub

End Class
End Namespace
