' Validates the bin number of a receipt detail line that has a warehouse. It first defaults a
' blank bin from the stock item's BinNumber. Then, unless BatchTraceability is "N" or STBINCTRL is
' NONE, it checks the bin against the STBINFMT mask position by position.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.POReceipts.Stock

Namespace Validation

    Public Class DetailBin
        Inherits Detail.POReceiptDetailValidator

        Protected Overrides Function InternalValidate(poReceiptDetailDTO As POReceiptDetailDTO) As Boolean
            Dim receipt As POReceiptDTO = poReceiptDetailDTO.POReceiptDTO

            ' A line with no warehouse passes at once, and no bin default is applied.
            If String.IsNullOrWhiteSpace(poReceiptDetailDTO.POReceiptDTO.PODetail.Warehouse) Then
                Return True
            Else
                If receipt.BoughtItem IsNot Nothing Then
                    ' The default bin is copied before the traceability check, so items marked "N"
                    ' still receive it.
                    If APIUtils.IsBlank(poReceiptDetailDTO.BinNo) Then
                        poReceiptDetailDTO.BinNo = CType(receipt.BoughtItem, STStockPODTO).BinNumber
                    End If

                    ' Only "N" skips validation; any other value, including Nothing, is checked.
                    If CType(receipt.BoughtItem, STStockPODTO).BatchTraceability <> "N" Then
                        Dim binControl As String = SageConfig.GetString("STBINCTRL")
                        Dim binNo As String = poReceiptDetailDTO.BinNo

                        If binControl = "NONE" Then
                            Return True
                        End If

                        If APIUtils.IsBlank(binNo) Then
                            AddMessage("poreceiptsBinNoMissing")
                            Return False
                        End If

                        Dim binLength As Integer = binNo.Length
                        ' A bin over 10 characters fails even when the format mask is longer.
                        If binLength > 10 Then
                            AddMessage("poreceiptsBinNoTooLong")
                            Return False
                        End If

                        Dim binFormat As String = SageConfig.GetString("STBINFMT")
                        Dim formatLength As Integer = binFormat.Length
                        ' An empty mask always fails, and so does a bin longer than the mask. A
                        ' bin shorter than the mask is checked only over its own length.
                        If formatLength = 0 Or binLength > formatLength Then
                            AddMessage("poreceiptsBinNoFormatInvalid")
                            Return False
                        End If

                        ' Only "#" mask positions are checked, and they require a numeric
                        ' character; other positions accept anything. With mask "##A###", bin
                        ' "12X4" passes, because positions 0, 1 and 3 are digits and position 2 is
                        ' unchecked. With mask "##", bin "1B" fails at position 1.
                        For position As Integer = 0 To binLength - 1
                            Dim binChar As String = binNo.Substring(position, 1)
                            Dim formatChar As String = binFormat.Substring(position, 1)
                            If formatChar = "#" Then
                                If Not IsNumeric(binChar) Then
                                    AddMessage("poreceiptsBinNoFormatInvalid")
                                    Return False
                                End If
                            End If
                        Next
                    End If
                End If

                Return True
            End If
        End Function

    End Class

End Namespace
