' Rejects an invoice whose item total is below zero, adding one message that carries the total as
' its parameter.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace Validation.Item
    <Serializable()>
    Public Class CheckTotal
		Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

        ''' <summary>
        ''' This validates that the total on the header is >= 0
        ''' </summary>
        Protected Overrides Function InternalValidate(objectoToValidate As PLInvoiceDTO) As Boolean
            Me.MessageParameters = New List(Of String)(New String() {objectoToValidate.ItemTotal.ToString()})

            ' Zero passes: a total of -0.01 fails, while 0 returns True.
            If objectoToValidate.ItemTotal < 0.0 Then
                Me.AddMessage("CheckTotalException:TotalErrorNegativeValues")
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
