Imports Prilelia.API.Framework.Exceptions
Imports System.Globalization

''' <summary>
''' Parses a two-sided quantity tolerance. Both ranges are stored as non-negative amounts or as
''' percentages of the base value.
''' </summary>
Friend Class clsTolerance
    Private m_dNegativeRange As Double
    Private m_dPositiveRange As Double
    Private m_bPositiveRangeIsPerc As Boolean
    Private m_bNegativeRangeIsPerc As Boolean

    Public ReadOnly Property NegativeRangeIsPerc As Boolean
        Get
            Return m_bNegativeRangeIsPerc
        End Get
    End Property

    Public ReadOnly Property PositiveRangeIsPerc As Boolean
        Get
            Return m_bPositiveRangeIsPerc
        End Get
    End Property

    Public ReadOnly Property PositiveRange As Double
        Get
            Return m_dPositiveRange
        End Get
    End Property

    Public ReadOnly Property NegativeRange As Double
        Get
            Return m_dNegativeRange
        End Get
    End Property

    ''' <summary>
    ''' A try value equal to the base goes to the positive side, which always passes at
    ''' equality.
    ''' </summary>
    Public Overloads Function IsWithinTolerance(ByRef dTryValue As Double, ByRef dBaseValue As Double) As Boolean
        If dTryValue < dBaseValue Then
            Return (IsWithinNegativeTolerance(dTryValue, dBaseValue))
        Else
            Return (IsWithinPositiveTolerance(dTryValue, dBaseValue))
        End If

    End Function

    ''' <summary>
    ''' Example: "%2" with base 100 allows up to 102, and a fixed "5" allows up to 105. The
    ''' upper bound itself passes.
    ''' </summary>
    Public Function IsWithinPositiveTolerance(ByRef dTryValue As Double, ByRef dBaseValue As Double) As Boolean
        Dim dVariation As Double

        If Me.PositiveRangeIsPerc Then
            dVariation = dBaseValue * m_dPositiveRange / 100
        Else
            dVariation = m_dPositiveRange
        End If

        If dTryValue > dBaseValue + dVariation Then
            Return (False)
        Else
            Return (True)
        End If
    End Function

    ''' <summary>
    ''' A Nothing value is treated as 0 before the Double check.
    ''' </summary>
    Public Function IsWithinNegativeTolerance(ByRef dTryValue As Nullable(Of Double), ByRef dBaseValue As Nullable(Of Double)) As Boolean
        Return IsWithinNegativeTolerance(If(dTryValue, 0.0), If(dBaseValue, 0.0))
    End Function

    ''' <summary>
    ''' Example: "-%10" with base 50 allows down to 45. A value of 45 passes and 44.9 fails.
    ''' </summary>
    Public Function IsWithinNegativeTolerance(ByRef dTryValue As Double, ByRef dBaseValue As Double) As Boolean
        Dim dVariation As Double

        If Me.NegativeRangeIsPerc Then
            dVariation = dBaseValue * m_dNegativeRange / 100
        Else
            dVariation = m_dNegativeRange
        End If

        If dTryValue < (dBaseValue - dVariation) Then
            Return (False)
        Else
            Return (True)
        End If
    End Function

    ' Constructor: Accepts a tolerance as defined in Sage.
    ' The default positive and negative tolerances initialise to zero.
    '
    ' Syntax: <tolerance> <space char> <tolerance>
    ' One segment may give the positive tolerance and the other the negative one.
    ' A percentage is written with % ahead of the digits, e.g. "%2 -1" is a
    ' positive maximum variance of plus 2% of the base value and a negative
    ' fixed variance of 1 unit.
    '
    ' "-1" means no tolerance check.
    '
    ' Note: clsTolerance() will raise an error if:
    ' 1. A non-numeric entry has been passed as a tolerance
    '    e.g "ABC 50" or "-10 $"
    ' 2. A decimal place is used
    '    e.g. "-100.50 50"
    '    as this code it not intended to handle money values
    '
    ' clsTolerance may not always raise an error if the tolerance is mis-specified but may
    ' produce unexpected results.

    Public Sub New(ByRef sTolerance As String)

        Dim bIsPercent As Boolean
        Dim iLoop As Integer
        Dim sChar As String = ""
        Dim iTolDelimiter As Integer = -1
        Dim iRelIndex As Integer
        Dim sTolerances() As String = New String(1) {}
        Dim bTolDelimFound As Boolean = False
        Dim dTolerance As Double

        ' sTolerance is ByRef, so the caller's variable receives the trimmed text. A Nothing
        ' string fails here.
        sTolerance = sTolerance.Trim()
        m_bPositiveRangeIsPerc = False
        m_bNegativeRangeIsPerc = False
        m_dNegativeRange = 0
        m_dPositiveRange = 0

        'Strip trailing spaces.

        sTolerance = sTolerance.TrimEnd()

        'Handle the special case of "-1" meaning no tolerance check

        If sTolerance = "-1" Then
            Exit Sub
        End If

        'Perform validity checks on the given Tolerence

        For iLoop = 1 To sTolerance.Length
            ' Mid$ is 1-based, so iLoop and iTolDelimiter are 1-based character positions.
            sChar = Mid$(sTolerance, iLoop, 1)

            'Validate the input variables

            If Not Double.TryParse(sChar, NumberStyles.Number, CultureInfo.CurrentCulture.NumberFormat, Nothing) _
                And sChar <> "%" And sChar <> "-" And sChar <> "+" And sChar <> " " Then
                Throw New ServiceException("Invalid character used in tolerance")

            Else
                If sChar = " " Then
                    bTolDelimFound = True
                Else
                    ' iTolDelimiter becomes the first non-space after the first space, so runs
                    ' of spaces between the two segments are accepted.
                    If (bTolDelimFound) And iTolDelimiter = -1 Then
                        iTolDelimiter = iLoop
                    End If
                End If
            End If
        Next iLoop

        ' Example: "%2 -1" gives iTolDelimiter 4 and the segments "%2" and "-1".
        If bTolDelimFound Then
            'Get Segment after tolerance delimiter

            sTolerances(1) = Mid$(sTolerance, iTolDelimiter).TrimEnd()

            'Get Segmnet up to and excl tolerance delimiter

            sTolerances(0) = Left$(sTolerance, iTolDelimiter - 1).TrimEnd()
        Else
            sTolerances(1) = String.Empty
            sTolerances(0) = sTolerance
        End If


        'Check there's not more than one tolerance delimiter

        iRelIndex = sTolerances(1).IndexOf(" "c) + 1

        ' Any space inside the second segment means three or more segments, e.g. "1 2 3".
        If iRelIndex <> 0 Then
            Throw New ServiceException("Invalid syntax in tolerance:" & sTolerance)

        End If


        'Get Values for the tolerances from string segments

        If sTolerances(0) <> String.Empty Then
            dTolerance = Me.ToleranceSegment(sTolerances(0), bIsPercent)

            ' Unsigned or "+" values go to the positive side. Zero or negative values go to
            ' the negative side, so "0" leaves both ranges zero.
            If dTolerance <= 0 Then
                m_dNegativeRange = -dTolerance
                m_bNegativeRangeIsPerc = bIsPercent
            Else
                m_dPositiveRange = dTolerance
                m_bPositiveRangeIsPerc = bIsPercent
            End If
        End If

        If sTolerances(1) <> String.Empty Then
            dTolerance = Me.ToleranceSegment(sTolerances(1), bIsPercent)

            ' Two segments for the same side, e.g. "-2 -3" or "%2 5", are rejected. A zero
            ' first segment is not detected as a duplicate.
            If dTolerance <= 0 Then

                'Make sure tolerance wasn't previously defined in the first string

                If m_dNegativeRange <> 0 Then
                    Throw New ServiceException("Invalid syntax in tolerance:" & sTolerance)

                End If
                m_dNegativeRange = -dTolerance
                m_bNegativeRangeIsPerc = bIsPercent
            Else
                'Make sure tolerance wasn't previously defined in the first string

                If m_dPositiveRange <> 0 Then
                    Throw New ServiceException("Invalid syntax in tolerance:" & sTolerance)
                End If
                m_dPositiveRange = dTolerance
                m_bPositiveRangeIsPerc = bIsPercent
            End If
        End If
    End Sub

    '/*
    '	** Method:			ToleranceSegment

    '	** Parameter List:	sTolSeg:	tolerance string segment to be decoded
    '	**					bIsPercent:	Set to true or false depending on if sTolSeg
    '	**								is a percentage or not

    '	** Returns:			Double: contains the value of the tolerance specified by sTolSeg
    '	**					Set bIsPercent true or false depending if it is a percentage or
    '	**					not
    '	*/

    Private Function ToleranceSegment(ByRef sTolSeg As String, ByRef bIsPercent As Boolean) As Double
        Dim dSegmentTolerance As Double = 0
        Dim sWork As String = ""
        Dim iStartDigit As Integer
        Dim sLeadSign As String = ""

        'Test whether sTolSegment has  sign, and set sLeadSign to the sign, if any

        If sTolSeg.StartsWith("-") Or sTolSeg.StartsWith("+") Then
            ' A sign may come before the %, so "-%5" and "+%5" are percentages. "%-5" also
            ' parses as a negative percentage.
            iStartDigit = 2
            sLeadSign = Left$(sTolSeg, 1)
        Else
            iStartDigit = 1
            sLeadSign = String.Empty
        End If

        'Test if the first character after any sign is a %.  If so then the tolerance described by
        '	* sTolSeg is a percentage so string manipulations can now take
        '	* place to get the tolerance value

        If Mid$(sTolSeg, iStartDigit, 1) = "%" Then
            sWork = sLeadSign & Mid$(sTolSeg, iStartDigit + 1)
            bIsPercent = True
        Else
            bIsPercent = False
            'flag it is not a percent
            sWork = sTolSeg
        End If

        'Test that sWork contains just numbers now

        On Error GoTo ToleranceSegmentFailed
        ' A segment that is only a sign or %, e.g. "+%" leaving "+", fails here.
        dSegmentTolerance = CDbl(sWork)
        On Error GoTo 0
        Return dSegmentTolerance

ToleranceSegmentFailed:

        ' This raises a plain Exception, unlike the ServiceException thrown by the
        ' constructor's own checks.
        Throw New Exception("Invalid syntax in tolerance")

    End Function

End Class
