' Maps one nlcodem row to a short-code DTO holding its description and up to ten nominal-code
' splits, read from numbered column pairs. When several rows come back for one posting code,
' GetCode merges them into a single DTO.
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL

    Public Class NLShortCodeMapper : Implements Spring.Data.Generic.IRowMapper(Of NLShortCodeDTO)

        Public Function MapRow(ByVal reader As System.Data.IDataReader, _
                               ByVal rowNum As Integer) As NLShortCodeDTO Implements Spring.Data.Generic.IRowMapper(Of NLShortCodeDTO).MapRow

            Dim myReader As NullMappingDataReader = reader
            Dim myDTO As New NLShortCodeDTO
            With myDTO
                .Description = myReader.GetString("description")

                'load up the 10 possible detail rows
                For counter As Integer = 1 To 10 Step 1
                    ' The suffix is two digits, so 1 gives "01". Columns
                    ' nominal_code01/percentage01 through nominal_code10/percentage10 must
                    ' therefore all be present in the result.
                    Dim lineNo As String = counter.ToString("00")

                    Dim detailDto As New NLShortCodeDetailDTO

                    'then populate the Nom code and its percentage
                    detailDto.NominalCode = myReader.GetString("nominal_code" & lineNo)
                    detailDto.Percentage = myReader.GetDouble("percentage" & lineNo)

                    'only add the detail if something was actually populated
                    If Not String.IsNullOrWhiteSpace(detailDto.NominalCode) Then
                        ' A blank or whitespace-only code skips the slot even if its percentage is
                        ' non-zero, so gaps close up. For example, filled slots 01 and 03 give a
                        ' list of two.
                        .NominalCodeList.Add(detailDto)
                    End If
                Next

            End With

            Return myDTO
        End Function

    End Class

End Namespace
