' Builds one county-and-postcode line whose layout follows the POSTCODE setting: postcode only,
' joined and cut to width, or padded apart to fill the width.
Imports Prilelia.IxleVo.Common.Cache
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial

Public Class MergeAddressLine : Inherits Global.Prilelia.IxleVo.Common.Core.SageBusinessObject
    Implements IMergeAddressLine

    Public Function GetMergedAddressLine(ByVal addressArray As IAddressArray, ByVal fieldWidth As Integer) As String Implements IMergeAddressLine.GetMergedAddressLine
        Dim postcodeConfig As String = SageConfig.GetString("POSTCODE").Trim
        ' Only "C", "L", "O" or a blank setting pass this check; a blank setting falls through to
        ' the padded branch.
        If postcodeConfig <> "C" And postcodeConfig <> "L" And postcodeConfig <> "O" _
                And Not String.IsNullOrWhiteSpace(postcodeConfig) Then
            Throw New SageConfigurationException("Invalid Sage Configuration for key POSTCODE")
        End If

        With addressArray
            If postcodeConfig = "O" Or String.IsNullOrWhiteSpace(.County) Then
                Return .PostCode
            ElseIf postcodeConfig = "L" Then
                'Combined county, postcode might be too long in which case it is truncated 
                Return Left(.County & " " & .PostCode, fieldWidth)
            Else
                'Combined county Code and Post Code should be right aligned, with a space between them 
                Dim iCountyLength As Integer, iPCodeLength As Integer, sSpaces As String
                iCountyLength = .County.TrimEnd().Length
                iPCodeLength = .PostCode.TrimEnd().Length
                ' With county "KENT", postcode "ME1 1AA" and width 20, padding is 20-1-11 = 8
                ' spaces, giving exactly 20 characters. If the parts need width-1 or more, sSpaces
                ' stays Nothing, and the result may exceed fieldWidth.
                If iCountyLength + iPCodeLength < fieldWidth - 1 Then
                    sSpaces = Space(fieldWidth - 1 - (iCountyLength + iPCodeLength))
                End If
                Return .County.TrimEnd() & " " & sSpaces & .PostCode.TrimEnd()
            End If
        End With

    End Function

End Class
