Imports Prilelia.IxleVo.Common.Data

''' <summary>
''' The NextBatchNumber provides the methods to get the next number in sequence and prevent it from being reused.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class NextBatchNumber : Inherits Global.Prilelia.IxleVo.Common.Data.SageBaseDAO
    Implements INextBatchNumber

#Region "Fields"

    Private _zeros As String
    Private _hashStart As Integer
    Private _hashEnd As Integer

    Private _lastAlphaValue As Boolean
    Private _lastAlphaKey As String

#End Region

#Region "Private Methods"

    Protected MustOverride ReadOnly Property AuditFileName As String

    Protected MustOverride ReadOnly Property KeyFormat As String
    Protected MustOverride ReadOnly Property UseAlphaNumeric As Boolean
    Protected MustOverride ReadOnly Property Prefix As String Implements INextBatchNumber.Prefix
    Protected MustOverride ReadOnly Property KeyFieldName As String
    Protected MustOverride ReadOnly Property SystemKey As String

    ''' <summary>
    ''' Only called when KeyFormat holds a '#'. The span runs from the first to the last '#':
    ''' "AB###X" gives zero-based positions 2 to 4 and _zeros "000".
    ''' </summary>
    Private Sub SetZeroFormat()
        _hashStart = KeyFormat.IndexOf("#")
        _hashEnd = KeyFormat.LastIndexOf("#")
        Dim spacer As String = KeyFormat.Substring(_hashStart, _hashEnd + 1 - _hashStart)
        _zeros = spacer.Replace("#", "0")
    End Sub
    ''' <summary>
    ''' Expects the code laid out like KeyFormat: with "AB###X", "AB041X" gives "041".
    ''' </summary>
    Public Function NumFromFormatted(ByVal full As String) As String Implements INextBatchNumber.NumFromFormatted
        Dim ret As String = full.Substring(_hashStart, _hashEnd + 1 - _hashStart)
        Return ret

    End Function
    Private Function InsertFormatNewNum(ByVal prev As String, ByVal newnum As String) As String
        ' Text around the digit span is kept from the previous code.
        Dim fmt As String = prev.Substring(0, _hashStart) + newnum + prev.Substring(_hashEnd + 1)
        Return fmt
    End Function
    ''' <summary>
    ''' Roll a code to the next number in the sequence
    ''' </summary>
    ''' <param name="sLastNumber">The last number used</param>
    ''' <param name="bForm">This code is zero formatted</param>
    ''' <returns>The next number in the sequence</returns>
    ''' <remarks></remarks>
    Private Function NextNumberToTry(ByVal sLastNumber As String, ByVal bForm As Boolean) As String

        If bForm Then
            Dim fmt As String
            If Not _alphaNumericUsed Then
                ' Format pads but never truncates: "041" gives "042", while "999" gives "1000"
                ' and the code grows by one character.
                fmt = Format(CLng(NumFromFormatted(sLastNumber)) + 1, _zeros)
            Else
                fmt = NumFromFormatted(sLastNumber)
                fmt = NextAlphaNumeric(fmt)
            End If

            NextNumberToTry = InsertFormatNewNum(sLastNumber, fmt)
        Else
            If Not _alphaNumericUsed Then
                ' Without a '#', _zeros holds the whole KeyFormat as the pattern.
                NextNumberToTry = Format(CLng(sLastNumber) + 1, _zeros)
            Else
                NextNumberToTry = NextAlphaNumeric(sLastNumber)
            End If
        End If
    End Function
    ''' <summary>
    ''' Determine whether the alphanumeric system key holds a value
    ''' </summary>
    ''' <remarks></remarks>
    Private Function UseAlphaKey() As Boolean
        ' Cached per key name, so config is reread only when AlphaNumSystemKey changes. A
        ' missing system key counts as False and is cached. Other errors propagate.
        Dim bUseAlphaKey As Boolean = False
        If Not String.IsNullOrWhiteSpace(AlphaNumSystemKey) Then
            If AlphaNumSystemKey = _lastAlphaKey Then
                Return _lastAlphaValue
            Else
                Try
                    Dim sValue As String
                    sValue = SageConfig.GetString(AlphaNumSystemKey)
                    If Not String.IsNullOrWhiteSpace(sValue) Then bUseAlphaKey = True
                Catch ex As SystemKeyMissingException
                Catch ex As Exception
                    Throw
                End Try
                _lastAlphaKey = AlphaNumSystemKey
                _lastAlphaValue = bUseAlphaKey
            End If
        End If
        Return bUseAlphaKey
    End Function
    ''' <summary>
    ''' Roll a code to the next available number
    ''' </summary>
    ''' <param name="sysKey"></param>
    ''' <param name="overrideSysKeyVal"></param>
    ''' <returns>The next available number in the sequence</returns>
    ''' <remarks></remarks>
    Private Function TryGetNextNumber(sysKey As String, Optional overrideSysKeyVal As String = Nothing) As String

        Dim bForm As Boolean
        If KeyFormat.Contains("#") Then
            SetZeroFormat()
            bForm = True
        Else
            bForm = False
            _zeros = KeyFormat
        End If


        Dim item As String = SageConfig.GetString(sysKey.TrimEnd())
        Dim sLastNumber As String
        ' GetNextNumber passes "0000" here to restart the search from the bottom instead of
        ' from the stored last number. A formatted key keeps its stored text and zeroes the digit span.
        sLastNumber = If(overrideSysKeyVal Is Nothing, item.TrimEnd(), If(bForm, InsertFormatNewNum(item.TrimEnd(), _zeros), overrideSysKeyVal))
        Dim sTryNumber As String = ""
        sTryNumber = NextNumberToTry(sLastNumber, bForm)

        ' Stops at the first candidate with no matching audit row.
        Do While 1 = 1

            ' The cap applies only to numeric sequences with MaximumValue above zero. Hitting
            ' it returns an empty string without updating the system key.
            If Not _alphaNumericUsed And MaximumValue > 0 Then
                If CLng(If(bForm, NumFromFormatted(sTryNumber), sTryNumber)) > MaximumValue Then
                    _MaxValueReached = True
                    Return String.Empty
                End If
            End If

            Dim iCount As Integer = AdoTemplate.ExecuteScalar(CommandType.Text, ReadAudSQL(sTryNumber))
            If iCount = 0 Then Exit Do

            sTryNumber = NextNumberToTry(sTryNumber, bForm)

        Loop
        'Update the system register with the latest value applied to the trans file
        SystemKeyDAO.UpdateKey(sysKey, sTryNumber.TrimEnd())

        ' The system key stores the number without Prefix; ReadAudSQL adds Prefix itself when
        ' probing.
        If Not String.IsNullOrEmpty(Prefix) Then
            sTryNumber = Prefix & sTryNumber
        End If

        TryGetNextNumber = sTryNumber

    End Function
    ''' <summary>
    ''' Build the query that counts the audited records holding the given number
    ''' </summary>
    ''' <param name="NextNum"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadAudSQL(NextNum As String) As String
        ' Single quotes in the value are doubled; table and field names are inserted as they
        ' are.
        Dim sql As String = "SELECT Count(*) FROM " & FullTableName(AuditFileName) &
                            " WHERE " & KeyFieldName & " = '" & Replace(Prefix & NextNum, "'", "''") & "'"
        Return sql
    End Function
    ''' <summary>
    ''' Calculate the next alphanumeric value in the sequence
    ''' </summary>
    ''' <param name="sLastNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NextAlphaNumeric(sLastNumber As String) As String
        ' Increments the rightmost character, carrying left while it wraps. A carry past the
        ' first character prepends "1": "A9Z" gives "AA0", and "ZZ" gives "100".
        Dim sReverse As String, sNewString As String, sNewLetter As String
        Dim bWrapped As Boolean
        Dim cPos As Integer, nLen As Integer

        sNewString = Nothing
        sReverse = StrReverse(sLastNumber)
        nLen = Len(sReverse)
        cPos = 0
        Do
            cPos = cPos + 1
            sNewLetter = NextANLetter(Mid(sReverse, cPos, 1), bWrapped)
            sNewString = sNewString & sNewLetter
            If cPos >= nLen And bWrapped Then
                sNewString = sNewString & "1"
                Exit Do
            End If
        Loop While bWrapped
        sNewString = sNewString & Mid(sReverse, cPos + 1)
        Return StrReverse(sNewString)
    End Function
    ''' <summary>
    ''' Calculate the next alphanumeric character in the sequence
    ''' </summary>
    ''' <param name="sLastLetter"></param>
    ''' <param name="bWrapped"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NextANLetter(sLastLetter As String, ByRef bWrapped As Boolean) As String
        ' '9' and the codes up to '@' step to "A". 'Z' and above, lowercase included, wrap to
        ' "0" and set the carry. Anything else takes the next character code.
        Dim cOCPos As Integer
        bWrapped = False
        cOCPos = Asc(sLastLetter)
        If cOCPos >= 57 And cOCPos < 65 Then
            Return "A"
        ElseIf cOCPos >= 90 Then
            bWrapped = True
            Return "0"
        Else
            Return Chr(cOCPos + 1)
        End If
    End Function

#End Region

    Public Sub New(sageModule As Global.Prilelia.IxleVo.Common.Types.SageModules)
        MyBase.New(sageModule)
    End Sub


    Public Property SystemKeyDAO As Global.Prilelia.IxleVo.Common.Types.Interfaces.ISystemKeyDAO Implements INextBatchNumber.SystemKeyDAO


    Public Property RetryOldNumbers As Boolean Implements INextBatchNumber.RetryOldNumbers


    Public Property AlphaNumSystemKey As String Implements INextBatchNumber.AlphaNumSystemKey

    Private _MaxValueReached As Boolean
    Public Property MaxValueReached() As Boolean Implements INextBatchNumber.MaxValueReached
        Get
            Return _MaxValueReached
        End Get
        Set(ByVal value As Boolean)
            _MaxValueReached = value
        End Set
    End Property


    Public Property MaximumValue As Integer Implements INextBatchNumber.MaximumValue

    Private _alphaNumericUsed As Boolean
    Public ReadOnly Property AlphaNumericUsed As String Implements INextBatchNumber.AlphaNumericUsed
        Get
            Return _alphaNumericUsed
        End Get
    End Property

    ''' <summary>
    ''' Get the next available number
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextNumber() As String Implements INextBatchNumber.GetNextNumber

        ' Reset on every call, then forced on when the alphanumeric system key holds a value.
        _alphaNumericUsed = UseAlphaNumeric

        If UseAlphaKey() Then
            _alphaNumericUsed = True
            Return TryGetNextNumber(AlphaNumSystemKey)
        End If


        Dim nextNumber As String = TryGetNextNumber(SystemKey)
        ' On hitting the cap, retry from "0000" to reuse free low numbers. _MaxValueReached
        ' stays set until its setter clears it.
        If _MaxValueReached AndAlso RetryOldNumbers Then
            Return TryGetNextNumber(SystemKey, "0000")
        End If
        Return nextNumber

    End Function

End Class
