' Holds the tolerance text check shared by the quantity tolerance validators. Each subclass passes
' its own text and supplies MessagePrefix for the message keys. Every character must pass
' IsNumeric or be "%", "-", "+" or a space, and the text may split into at most two
' space-separated parts.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST

Public MustInherit Class ToleranceValidatorBase : Inherits MasterDTOValidatorBase(Of StockDTO)

#Region "Functionality"
    Protected Function CheckTolerance(ByVal qtyTotal As String) As Boolean
        Dim blnSpaceFound As Boolean
        Dim lngSpacePosition As Decimal = -1
        Dim strOneChar As String
        Dim qtyArray As New List(Of String)

        ' Len and Mid are 1-based, so the loop runs over positions 1 to the length. An empty text
        ' skips the loop and passes.
        For lngCounter = 1 To Len(qtyTotal)
            strOneChar = Mid(qtyTotal, lngCounter, 1)

            If Not IsNumeric(strOneChar) And strOneChar <> "%" And strOneChar <> "-" And strOneChar <> "+" And strOneChar <> " " Then
                AddMessage(MessagePrefix & "InvalidCharacterInTolerance", qtyTotal)
                Return False
            End If

            ' lngSpacePosition records the first non-space character after the first space, which
            ' is where the second part starts.
            If strOneChar = " " Then
                blnSpaceFound = True
            ElseIf blnSpaceFound And lngSpacePosition = -1 Then
                lngSpacePosition = lngCounter
            End If
        Next
        ' For example, "5% 10%" has its space at 3 and its split at 4, giving "5%" and "10%".
        ' Trailing spaces alone never set a split position.
        If blnSpaceFound And lngSpacePosition <> -1 Then
            qtyArray.Add(RTrim(Left(qtyTotal, lngSpacePosition - 1)))
            qtyArray.Add(RTrim(Mid(qtyTotal, lngSpacePosition)))
        Else
            qtyArray.Add(Nothing)
            qtyArray.Add(RTrim(qtyTotal))
        End If
        ' Only the second part is tested. "5 10 15" splits into "5" and "10 15", which still holds
        ' a space and is rejected.
        If InStr(1, qtyArray(1), " ") <> 0 Then
            AddMessage(MessagePrefix & "InvalidSyntaxInTolerance", qtyTotal)
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Properties"
    Protected MustOverride Property MessagePrefix As String
#End Region

End Class
