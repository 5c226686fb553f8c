' Checks that an account code's direct-posting flag, when one is given, is Y, G or N.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace AccountCode
Public Class DirectPostingValidator
    Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

    Private _PropertiesValidated As New List(Of String)({"DirectPosting"})

    Protected Overrides Function InternalValidate(ByVal objectToValidate As AccountCodeDTO) As Boolean

        ' Set first so a failure message can quote the rejected flag.
        MessageParameters = New List(Of String)(New String() {objectToValidate.DirectPosting})

        ' Blank or whitespace passes. Only a non-blank value outside Y, G and N fails; for
        ' example, "X" returns False.
        If Not String.IsNullOrWhiteSpace(objectToValidate.DirectPosting) Then
            If objectToValidate.DirectPosting <> "Y" AndAlso _
               objectToValidate.DirectPosting <> "G" AndAlso _
               objectToValidate.DirectPosting <> "N" Then
                AddMessage("DirectPostingValidator.InvalidDirectPosting")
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
