''' <summary>
''' Holds one set of VAT figures: net and VAT amounts in local and transaction currency, rounding
''' settings with rounded results, and non-recoverable VAT with its rate and accounts.
''' ListVatItemsByVatCode calls AddTo when a second item with the same VAT code arrives, so that
''' collection ends up with one running total per code.
''' </summary>
Public Class VATItemDTO
    Implements System.ICloneable

    Public Property LocalVATAmount As Double
    Public Property CurrVATAmount As Double
    Public Property PercentageUsed As Double
    Public Property LineNumber As Integer
    Public Property LocalNetAmount As Double
    Public Property CurrNetAmount As Double
    Public Property VatCode As String
    Public Property NominalCode As String
    Public Property RoundRule As String
    Public Property SmallestUnit As Double
    Public Property RoundMethod As String
    Public Property RoundCurrVatAmount As Double
    Public Property RoundLocalVatAmount As Double

    Public Property CurrVatableAmount As Double
    Public Property Amount As Double
    Public Property VATAmount As Double
    Public Property CurrNonRecVAT As Double
    Public Property NonRecoverableRate As Double
    Public Property PendingAccount As String
    Public Property ContraAccount As String
    Public Property LocalNonRecVAT As Double
    Public Property TotalPosNonRec As Double
    Public Property TotalNegNonRec As Double


    ''' <summary>
    ''' Use as default to allow extensions
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        ' MemberwiseClone makes a shallow copy, but every property is a number or an immutable
        ' string, so the copy shares no mutable state with the original.
        Return Me.MemberwiseClone()
    End Function
    ''' <summary>
    ''' Sums only the net, VAT, rounded VAT and non-recoverable amounts; codes, rates, line number
    ''' and the other totals keep this item's values. Example: local net 100 and VAT 20 plus 50 and
    ''' 10 gives 150 and 30.
    ''' </summary>
    Public Sub AddTo(toAdd As VATItemDTO)
        With toAdd
            Me.LocalNetAmount += .LocalNetAmount
            Me.CurrNetAmount += .CurrNetAmount
            Me.CurrVATAmount += .CurrVATAmount
            Me.LocalVATAmount += .LocalVATAmount

            Me.RoundCurrVatAmount += .RoundCurrVatAmount
            Me.RoundLocalVatAmount += .RoundLocalVatAmount

            Me.CurrNonRecVAT += .CurrNonRecVAT
            Me.LocalNonRecVAT += .LocalNonRecVAT

        End With
    End Sub
    Public Sub DebugMe()
    End Sub

    Protected Overridable Function DebugString() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("VAT Code:" & VatCode)
        sb.AppendLine("Currency Vat Amount:" & CurrVATAmount)
        sb.AppendLine("Local Vat Amount:" & LocalVATAmount)
        sb.AppendLine("Round Curr Vat Amount:" & RoundCurrVatAmount)
        sb.AppendLine("Curr Non Rec:" & CurrNonRecVAT)
        sb.AppendLine("Local Non Rec:" & LocalNonRecVAT)
        Return sb.ToString

    End Function

End Class
