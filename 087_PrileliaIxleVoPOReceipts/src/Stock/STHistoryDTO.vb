' Carries the values of one stock history movement as plain properties, with no logic beyond
' creating the cost breakdown on first read.
Imports Prilelia.API.Framework.BaseClasses
Imports Prilelia.IxleVo.Distribution.Types

Namespace Stock

    Public Class STHistoryDTO

        Public Property BatchNumber As String


        Public Property Comments As String

        ' should this be created_date when prilelia moves to sage

        Public Property Dated As Date

        ''' <summary>
        ''' Nullable, so a movement can carry no expiry date, unlike Dated and MovementDate.
        ''' </summary>
        Public Property ExpiryDate As Date?

        Public Property FromBinNumber As String

        Public Property LotNumber As String


        ''' <summary>
        ''' Evidently positive to decrease stock and so on??
        ''' </summary>
        ''' <remarks></remarks>
        Public Property MovementCost As Double

        Public Property MovementDate As Date

        Public Property MovementQuantity As Double


        Public Property MovementReference As String


        Public Property MovementSource As String


        ''' <summary>
        ''' Starts as an empty string rather than Nothing, as does ValueOnlyAdjIndicator.
        ''' </summary>
        Public Property NLCategory As String = String.Empty


        Public Property OpeningBalance As Double


        Public Property Product As String


        Public Property Warehouse As String

        Public Property SequenceNumber As String


        Public Property SerialNumber As String


        Public Property ToBinNumber As String


        Public Property TransactionType As String


        Public Property UserID As String

        Public ReadOnly Property StockCostsBreakdown() As StockCostBreakdown
            Get
                ' Created on first access, so this property never returns Nothing and callers fill
                ' in the one instance held by the object instead of assigning a new one.
                If _StockCostsBreakdown Is Nothing Then
                    _StockCostsBreakdown = New Prilelia.IxleVo.Distribution.Types.StockCostBreakdown
                End If

                Return _StockCostsBreakdown
            End Get
        End Property
        Private _StockCostsBreakdown As Prilelia.IxleVo.Distribution.Types.StockCostBreakdown

        Public Property ValueOnlyAdjIndicator As String = String.Empty

    End Class

End Namespace
