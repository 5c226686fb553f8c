' Validates a financial item's VAT register type and, when DA0370 is on and a VAT register is
' given, its normal register. ValidateRegisterType accepts "P" and "C" and sets ReadNormal,
' accepts "N" without setting it, and rejects any other code with InvalidRegisterType. Validate
' runs the base checks first, then stamps NormalRegister. If ReadNormal is set, it fails with
' InvalidNormalVATRegister when CERegsdDAO finds no record for the register. Validate reads
' ReadNormal as ValidateRegisterType last left it, so that call must come first for the same item.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Distribution.Types.VAT
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.FinancialTransaction.Item
Public Class FinanceVATRegisterValidator
    Inherits Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item.VATRegisterValidator

#Region "Properties"
    Private _ReadNormal As Boolean
    Protected Property ReadNormal() As Boolean
        Get
            Return _ReadNormal
        End Get
        Set(value As Boolean)
            _ReadNormal = value
        End Set
    End Property
#End Region

#Region "Methods"
    Protected Overrides Function ValidateRegisterType(ByVal objectToValidate As IFinancialTransItem) As Object
        ' Cleared first so a value set while checking an earlier item cannot make this item
        ' require the register lookup.
        ReadNormal = False
        Select Case objectToValidate.RegisterType
            Case "P", "C"
                ReadNormal = True
            ' "N" is valid but leaves ReadNormal false, so Validate skips the register lookup.
            Case "N"
            Case Else
                AddMessage("InvalidRegisterType", "RegisterType")
                Return False
        End Select
        Return True
    End Function

    Protected Overrides Function Validate(ByVal objectToValidate As IFinancialTransItem) As Boolean
        If Not MyBase.Validate(objectToValidate) Then Return False
        If ProjectConfig.DA0370 AndAlso Not String.IsNullOrWhiteSpace(objectToValidate.VatRegister) Then
            objectToValidate.NormalRegister = Prilelia.IxleVo.Distribution.Types.VAT.CERegsd.NormalRegister
            If ReadNormal Then
                Dim regNormal As CERegsd = CERegsdDAO.GetData(objectToValidate.VatRegister)
                If regNormal Is Nothing Then
                    AddMessage("InvalidNormalVATRegister", "NormalRegister")
                    Return False
                End If
            End If
        End If
        Return True
    End Function
#End Region

End Class
End Namespace
