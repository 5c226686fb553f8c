' Rejects a batch in which two items share an account and the same non-blank item number, and
' gives subclasses a per-pair hook for further checks. Each class first numbers the items 0, 1, 2
' and so on in OurID so they can be told apart, then compares every ordered pair, so each pair is
' met twice. The first duplicate or failed hook stops the scan with False.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Batch

    Public Class ItemRepeatedWithinDTONew
        Inherits BatchValidatorNew

        Protected Overrides Function InternalValidate(ByVal finBatch As BusinessDTO) As Boolean
            Dim counter As Integer = 0
            Dim finBatch1 As IFinancialBatch = CType(finBatch, IFinancialBatch)

            ' OurID is overwritten with the item's position. The pair loops rely on these values
            ' being distinct to skip an item compared with itself.
            For Each financialTransItem As IEditableBusinessObject In finBatch1.Items
                financialTransItem.OurID = counter
                counter += 1
            Next

            For Each financialTransItem As IFinancialTransItem In finBatch1.Items

                For Each checkItem As IFinancialTransItem In finBatch1.Items

                    ' Set on every inner pass, so when False is returned the parameters describe
                    ' the failing pair, including a failure from AdditionalItemCheck.
                    MessageParameters = {financialTransItem.Account, financialTransItem.ItemNo, financialTransItem.OurID.ToString(), checkItem.OurID.ToString()}.ToList()
                    If checkItem.OurID <> financialTransItem.OurID Then
                        If checkItem.Account = financialTransItem.Account And Not String.IsNullOrWhiteSpace(checkItem.ItemNo) And Not String.IsNullOrWhiteSpace(financialTransItem.ItemNo) Then
                            ' Example: items A/100, B/100 and A/100 get OurIDs 0, 1 and 2. Outer 0
                            ' meets inner 2 with the same account and number, so the message gets
                            ' A, 100, 0, 2 and the method returns False.
                            If (checkItem.ItemNo = financialTransItem.ItemNo) Then
                                AddMessage("ItemNumberRepeatedInBatch", {financialTransItem.Account, financialTransItem.ItemNo, financialTransItem.OurID.ToString(), checkItem.OurID.ToString()})
                                Return False
                            End If
                        End If
                    End If

                    ' Runs for every ordered pair, including an item paired with itself, because
                    ' it sits outside the OurID test.
                    If Not AdditionalItemCheck(checkItem, financialTransItem) Then
                        Return False
                    End If
                Next
            Next
            ' Reached when no pair fails, including for a batch with no items.
            Return True
        End Function

        ''' <summary>
        ''' Hook for subclasses; returning False stops validation of the whole batch.
        ''' </summary>
        Protected Overridable Function AdditionalItemCheck(checkItem As IFinancialTransItem, financialTransItem As IFinancialTransItem) As Boolean
            Return True
        End Function

    End Class

    Public Class ItemRepeatedWithinDTO
        Inherits BatchValidator

        ''' <summary>
        ''' Same rule as the New class, on a batch that is already typed. No MessageParameters are
        ''' set here, so only the values passed to AddMessage describe the duplicate.
        ''' </summary>
        Protected Overrides Function Validate(ByVal finBatch As IFinancialBatch) As Boolean
            Dim counter As Integer = 0

            For Each financialTransItem As IFinancialTransItem In finBatch.Items
                financialTransItem.OurID = counter
                counter += 1
            Next

            For Each financialTransItem As IFinancialTransItem In finBatch.Items

                For Each checkItem As IFinancialTransItem In finBatch.Items


                    If checkItem.OurID <> financialTransItem.OurID Then
                        If checkItem.Account = financialTransItem.Account And Not String.IsNullOrWhiteSpace(checkItem.ItemNo) And Not String.IsNullOrWhiteSpace(financialTransItem.ItemNo) Then
                            If (checkItem.ItemNo = financialTransItem.ItemNo) Then
                                AddMessage("ItemNumberRepeatedInBatch", {financialTransItem.Account, financialTransItem.ItemNo, financialTransItem.OurID.ToString(), checkItem.OurID.ToString()})
                                Return False
                            End If
                        End If
                    End If

                    If Not AdditionalItemCheck(checkItem, financialTransItem) Then
                        Return False
                    End If
                Next
            Next
            Return True
        End Function

        Protected Overridable Function AdditionalItemCheck(checkItem As IFinancialTransItem, financialTransItem As IFinancialTransItem) As Boolean
            Return True
        End Function
    End Class
End Namespace
