' Holds a general ledger code's current balance and six PeriodFigures sets, covering last, this
' and next year both as actuals and as Rep figures. CopyFrom fills this instance from another by
' handing each source set to the matching set here. No field is reassigned, so the six objects
' this instance exposes stay the same references throughout.
Namespace Data.GL


    Public Class GLCodeBalances

        ''' <summary>
        ''' The six sets have no setters and are reachable only through the read-only properties
        ''' below.
        ''' </summary>
        Private _thisYearActuals As PeriodFigures
        Private _nextYearActuals As PeriodFigures
        Private _thisYearActualsRep As PeriodFigures
        Private _nextYearActualsRep As PeriodFigures
        Private _lastYearActualsRep As PeriodFigures
        Private _lastYearActuals As PeriodFigures

        Public Property CurrentBalance As Double?

        Public ReadOnly Property ThisYearActuals As PeriodFigures
            Get
                Return _thisYearActuals
            End Get
        End Property

        Public ReadOnly Property NextYearActuals As PeriodFigures
            Get
                Return _nextYearActuals
            End Get
        End Property

        Public ReadOnly Property LastYearActuals As PeriodFigures
            Get
                Return _lastYearActuals
            End Get
        End Property

        Public ReadOnly Property ThisYearActualsRep As PeriodFigures
            Get
                Return _thisYearActualsRep
            End Get
        End Property

        Public ReadOnly Property NextYearActualsRep As PeriodFigures
            Get
                Return _nextYearActualsRep
            End Get
        End Property

        Public ReadOnly Property LastYearActualsRep() As PeriodFigures
            Get
                Return _lastYearActualsRep
            End Get
        End Property


        ''' <summary>
        ''' CurrentBalance is not copied here; only the six period sets are. fromBalances must not
        ''' be Nothing, since the With block reads each of its properties.
        ''' </summary>
        Public Sub CopyFrom(ByVal fromBalances As GLCodeBalances)

            With fromBalances
                ThisYearActuals.CopyFrom(.ThisYearActuals)
                LastYearActuals.CopyFrom(.LastYearActuals)
                NextYearActuals.CopyFrom(.NextYearActuals)
                ThisYearActualsRep.CopyFrom(.ThisYearActualsRep)
                LastYearActualsRep.CopyFrom(.LastYearActualsRep)
                NextYearActualsRep.CopyFrom(.NextYearActualsRep)
            End With

        End Sub

    End Class

End Namespace
