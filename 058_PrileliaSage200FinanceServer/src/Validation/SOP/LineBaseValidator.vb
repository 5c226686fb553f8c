' Abstract base for SOP order line validators, built on DTOWarningValidator, that declares the
' line type a validator handles and the ValidateLine step each derived validator implements. It
' also holds a private helper that copies the DTO's spare date, text, flag and number fields onto
' a Sage order line.
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Sage.Accounting.SOP


Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    Public MustInherit Class LineBaseValidator(Of T As {OrderDetailBaseDTO})
        Inherits DTOWarningValidator(Of T)

        ''' <summary>
        ''' Derived validators return the LineType they handle; the free-text validator returns
        ''' FreeText.
        ''' </summary>
        Protected MustOverride ReadOnly Property ValidatorFor() As LineType

        ''' <summary>
        ''' In the free-text validator, each failure is reported through AddMessage and the method
        ''' returns False.
        ''' </summary>
        Protected MustOverride Function ValidateLine(ByVal objectToValidate As T) As Boolean

        ''' <summary>
        ''' Each spare field is copied only when the DTO supplies it, so a null value keeps the
        ''' line's existing spare value. An empty SpareText string is not Nothing, so it does
        ''' overwrite the line's text.
        ''' </summary>
        Private Sub PopulateSpares(objectToValidate As T, standardLine As SOPOrderReturnLine)
            If objectToValidate.SpareDate1.HasValue Then
                standardLine.SpareDate1 = objectToValidate.SpareDate1.Value
            End If
            If objectToValidate.SpareDate2.HasValue Then
                standardLine.SpareDate2 = objectToValidate.SpareDate2.Value
            End If
            If objectToValidate.SpareDate3.HasValue Then
                standardLine.SpareDate3 = objectToValidate.SpareDate3.Value
            End If

            If objectToValidate.SpareText1 IsNot Nothing Then
                standardLine.SpareText1 = objectToValidate.SpareText1
            End If
            If objectToValidate.SpareText2 IsNot Nothing Then
                standardLine.SpareText2 = objectToValidate.SpareText2
            End If
            If objectToValidate.SpareText3 IsNot Nothing Then
                standardLine.SpareText3 = objectToValidate.SpareText3
            End If

            If objectToValidate.SpareBit1.HasValue Then
                standardLine.SpareBit1 = objectToValidate.SpareBit1.Value
            End If
            If objectToValidate.SpareBit2.HasValue Then
                standardLine.SpareBit2 = objectToValidate.SpareBit2.Value
            End If
            If objectToValidate.SpareBit3.HasValue Then
                standardLine.SpareBit3 = objectToValidate.SpareBit3.Value
            End If

            If objectToValidate.SpareNumber1.HasValue Then
                standardLine.SpareNumber1 = objectToValidate.SpareNumber1.Value
            End If
            If objectToValidate.SpareNumber2.HasValue Then
                standardLine.SpareNumber2 = objectToValidate.SpareNumber2.Value
            End If
            If objectToValidate.SpareNumber3.HasValue Then
                standardLine.SpareNumber3 = objectToValidate.SpareNumber3.Value
            End If
        End Sub

    End Class

End Namespace
