' Normalises the page number in a stock record's STTech data, so it may change the record while
' checking it. A blank page number becomes "001" when any of the twelve text lines is filled, and
' otherwise stays blank. A filled page number must parse as an integer from 0 to 999, and is
' rewritten as three digits with leading zeros.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Class TechPageNumberValidator : Inherits MasterDTOValidatorBase(Of StockDTO)

    ''' <summary>
    ''' The list starts empty, and nothing here adds to it.
    ''' </summary>
    Private _PropertiesValidated As List(Of String) = New List(Of String)

#Region "Functionality"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        ' STTech is read without a Nothing check, so the record must carry it.
        Dim stTechDTO As SttechDTO = objectToValidate.STTech
        If String.IsNullOrWhiteSpace(stTechDTO.PageNumber) Then
            ' The "001" default is applied only when at least one text line has content. An
            ' entirely blank tech section keeps a blank page number and still passes.
            If Not String.IsNullOrWhiteSpace(stTechDTO.Text01) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text02) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text03) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text04) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text05) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text06) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text07) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text08) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text09) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text10) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text11) _
                OrElse Not String.IsNullOrWhiteSpace(stTechDTO.Text12) Then
                stTechDTO.PageNumber = "001"
            End If
        Else
            Dim pageNumberInt As Integer = 0
            ' TryParse accepts surrounding whitespace and a sign, so " 42" becomes "042" below.
            ' "-5" parses but fails the range test, "1000" is too large, and "12a" fails to parse.
            If Not Int32.TryParse(stTechDTO.PageNumber, pageNumberInt) OrElse pageNumberInt < 0 Or pageNumberInt >= 1000 Then
                ' The entered text, not the parsed number, is given to the message.
                AddMessage("InvalidPageNumber", stTechDTO.PageNumber)
                Return False
            Else
                'If we've got here, the string entered was an Int32 between 0 and 999: we need to convert it into a 3-character string padded with zeros if necessary.
                stTechDTO.PageNumber = pageNumberInt.ToString("D3")
            End If
        End If
        Return True
    End Function
#End Region

#Region "Properties"
    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
#End Region
End Class
