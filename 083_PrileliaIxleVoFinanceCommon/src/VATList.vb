' Accumulates VAT lines per VAT code for a posting. AddVATLine merges each call into VATList1 and
' returns that same list.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Public Class VATList
    Inherits SageBaseDAO
    Implements IVATList

    Protected Sub New()
        MyBase.New(SageModules.SalesPurchase)
    End Sub

#Region " Properties "

    Public Property RoundDecimalPlaces() As Integer Implements IVATList.RoundDecimalPlaces

    ''' <summary>
    ''' Starts as Nothing; callers need to assign a list before the first AddVATLine.
    ''' </summary>
    Public Property VATList1() As List(Of VATItemDTO) Implements IVATList.VATList1

#End Region

#Region " Methods "

    Public Function AddVATLine(ByVal vatCode As VATCodeDTO, ByVal localValue As Double, ByVal vatAmount As Double) As List(Of VATItemDTO) Implements IVATList.AddVATLine

        Dim vatItem As VATItemDTO

        ' Calls with a zero VAT amount are skipped entirely, so their localValue is not added
        ' either.
        If vatAmount <> 0 Then
            ' Lines are merged by VAT code. Adding (100, 20) and then (50, 10) for one code leaves
            ' a single item with Amount 150 and VATAmount 30.
            vatItem = VATList1.Find(Function(item) item.VatCode = vatCode.VatCode)
            If vatItem Is Nothing Then
                vatItem = New VATItemDTO
                vatItem.Amount = localValue
                ' The nominal code comes from the first line added for a code; later calls only
                ' add to the totals.
                vatItem.NominalCode = vatCode.ContraAccount
                vatItem.VATAmount = vatAmount
                vatItem.VatCode = vatCode.VatCode
                VATList1.Add(vatItem)
            Else
                vatItem.Amount += localValue
                vatItem.VATAmount += vatAmount
            End If
        End If

        Return VATList1
    End Function

#End Region

End Class
