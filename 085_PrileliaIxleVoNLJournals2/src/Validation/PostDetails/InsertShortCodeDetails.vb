' Replaces, in place, each journal detail that carries ExpandedShortCodeItems with those items,
' rescanning the list until a whole pass finds none left; it never fails.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common

Namespace Validation.PostDetails
    Public Class InsertShortCodeDetails
        Inherits SEDTOValidatorNew(Of NLJournalDTO)

        Protected Overrides Function InternalValidate(nlJournalDTO As NLJournalDTO) As Boolean

            Dim isAShortCodeDetailInserted As Boolean

            Do

                isAShortCodeDetailInserted = False
                Dim detailIndex As Integer = 0

                For Each nominalDetail In nlJournalDTO.NLJournalDetailList

                    If nominalDetail.ExpandedShortCodeItems IsNot Nothing Then
                        isAShortCodeDetailInserted = True

                        ' Example: details A, S, B, where S expands to x and y, become A, x, y, B,
                        ' with the items taking S's index in order.
                        nlJournalDTO.NLJournalDetailList.RemoveAt(detailIndex)

                        For Each detail As NLJournalDetailDTO In nominalDetail.ExpandedShortCodeItems
                            nlJournalDTO.NLJournalDetailList.Insert(detailIndex, detail)
                            detailIndex += 1
                        Next

                        ' The list was just changed, so the enumeration must stop here; the outer
                        ' loop rescans, which also expands inserted items that carry their own
                        ' items.
                        Exit For
                    End If

                    detailIndex += 1
                Next

            Loop While isAShortCodeDetailInserted

            Return True
        End Function
    End Class
End Namespace
