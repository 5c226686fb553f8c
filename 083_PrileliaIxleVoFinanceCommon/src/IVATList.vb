' Holds VAT lines as a List of VATItemDTO. AddVATLine takes a VAT code, a local value and a VAT
' amount and returns a list of VAT items.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Public Interface IVATList
    Function AddVATLine(ByVal vatCode As VATCodeDTO, localValue As Double, vatAmount As Double) As List(Of VATItemDTO)
    ''' <summary>
    ''' Maximum accuracy is 8 decimal places
    ''' </summary>
    Property RoundDecimalPlaces As Integer
    Property VATList1 As List(Of VATItemDTO)
End Interface
