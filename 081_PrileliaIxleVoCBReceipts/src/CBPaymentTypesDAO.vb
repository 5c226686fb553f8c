Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Public Class CBPaymentTypesDAO
    Implements ICBPaymentTypesDAO

    ''' <summary>
    ''' Built on the first GetPaymentTypes call and kept, so every later call returns this same list
    ''' instance.
    ''' </summary>
    Private _paymentTypes As List(Of CBPaymentTypeDTO)

    Public Function GetPaymentTypes() As IList(Of CBPaymentTypeDTO) Implements ICBPaymentTypesDAO.GetPaymentTypes
        If _paymentTypes Is Nothing Then
            _paymentTypes = New List(Of CBPaymentTypeDTO)
            _paymentTypes.Add(New CBPaymentTypeDTO("M", "Manual"))
            _paymentTypes.Add(New CBPaymentTypeDTO("C", "Cheque"))
            _paymentTypes.Add(New CBPaymentTypeDTO("I", ""))
        End If
        ' Callers get the cached list itself, so any change they make to it is seen by later
        ' calls.
        Return _paymentTypes
    End Function
End Class
