' Validates a sales order comment line, which needs a non-blank description, and copies the
' description and display flags onto the Sage comment line.
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrderProcessing.Header
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting.SOP

Namespace Prilelia.Sage200.Finance.Server.Validation.SOP
    Public Class CommentLineTypeValidator
        Inherits LineBaseValidator(Of OrderCommentDTO)

        Protected Overrides ReadOnly Property ValidatorFor As Types.OrderProcessing.Detail.LineType
            Get
                Return LineType.Comment
            End Get
        End Property

        Protected Overrides Function ValidateLine(objectToValidate As OrderCommentDTO) As Boolean
            Dim commentLine As SOPCommentLine = CType(objectToValidate.SageObject, SOPCommentLine)
            ' Nothing is written to the line when the description check fails.
            If Not ValidateItemDescription(objectToValidate.ItemDescription) Then Return False

            commentLine.ItemDescription = objectToValidate.ItemDescription
            ' An unset flag leaves the Sage line's current value.
            If objectToValidate.ShowOnAccountDocs.HasValue Then commentLine.ShowOnCustomerDocs = objectToValidate.ShowOnAccountDocs.Value

            If Not String.IsNullOrWhiteSpace(objectToValidate.ShowOnPickingList) Then
                ' CChar takes the first character, so "Y", "y" or "yes" mean account documents,
                ' any other non-blank value means none, and a blank value leaves the setting
                ' unchanged.
                If Char.ToUpper(CChar(objectToValidate.ShowOnPickingList)) = "Y" Then
                    commentLine.ShowOnPickingListType = SOPShowOnPickingListEnum.AccountDocument
                Else
                    commentLine.ShowOnPickingListType = SOPShowOnPickingListEnum.None
                End If
            End If
            Return True
        End Function

        Private Function ValidateItemDescription(itemDescription As String) As Boolean
            ' Null, empty and whitespace-only descriptions all fail with ItemDescriptionRequired.
            If String.IsNullOrWhiteSpace(itemDescription) Then
                AddMessage("ItemDescriptionRequired")
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
