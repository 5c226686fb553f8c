' Stock data helpers: day counts from a fixed base date, and integers as right-aligned
' space-padded text.
Namespace Utility
    Module modSTDataFuncs
        Public Function JulianDate(ByRef dDate As Date) As Integer
            JulianDate = DateDiff(DateInterval.Day, New Date(1899, 12, 31), dDate)

        End Function

        Public Function RightJustifiedSpaced(ByRef iOrig As Integer, ByRef iStrSize As Integer) As String
            Dim sTemp As New String(" "c, iStrSize)

            ' Example: 42 with size 5 gives three spaces followed by 42.
            RightJustifiedSpaced = RSet(iOrig.ToString(), sTemp.Length)

        End Function
    End Module
End Namespace
