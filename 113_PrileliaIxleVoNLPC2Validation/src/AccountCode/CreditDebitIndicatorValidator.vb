' Checks that an account code's credit/debit indicator, when one is given, is C or D.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace AccountCode
Public Class CreditDebitIndicatorValidator
    Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

    Private _PropertiesValidated As New List(Of String)({"CreditDebitInd"})

    Protected Overrides Function InternalValidate(ByVal objectToValidate As AccountCodeDTO) As Boolean

        ' Set first so a failure message can quote the rejected indicator.
        MessageParameters = New List(Of String)(New String() {objectToValidate.CreditDebitInd})

        ' Blank or whitespace passes. Only a non-blank value other than C or D fails; for example,
        ' "X" returns False.
        If Not String.IsNullOrWhiteSpace(objectToValidate.CreditDebitInd) Then
            If objectToValidate.CreditDebitInd <> "C" AndAlso _
               objectToValidate.CreditDebitInd <> "D" Then
                AddMessage("CreditDebitIndicatorValidator.InvalidCreditDebitIndicator")
                Return False
            End If
        End If
        Return True
    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property

End Class
End Namespace
