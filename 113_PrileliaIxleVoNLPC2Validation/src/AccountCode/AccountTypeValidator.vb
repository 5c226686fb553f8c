' Checks that an account code's type, when one is given, is P, B or C, and reports any other value
' as invalid.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace AccountCode
Public Class AccountTypeValidator
    Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

    ''' <summary>
    ''' Names the single DTO property this validator covers, returned through PropertiesValidated.
    ''' </summary>
    Private _PropertiesValidated As New List(Of String)({"AccountType"})

    Protected Overrides Function InternalValidate(ByVal objectToValidate As AccountCodeDTO) As Boolean

        MessageParameters = New List(Of String)(New String() {objectToValidate.AccountType})

        ' A blank or whitespace type passes here. Only a non-blank value outside P, B and C fails;
        ' for example, "X" returns False.
        If Not String.IsNullOrWhiteSpace(objectToValidate.AccountType) Then
            If objectToValidate.AccountType <> "P" AndAlso _
               objectToValidate.AccountType <> "B" AndAlso _
               objectToValidate.AccountType <> "C" Then
                AddMessage("AccountTypeValidator.InvalidAccountType")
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
