''' <summary>
''' Holds one filter rule: a field name, a numeric value and a condition phrase. ConditionSymbol
''' maps the phrase to the Excel comparison operator used with that value.
''' </summary>
Friend Class Condition
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Arguments are field, value, then condition phrase, such as ("amount", 100, "is greater
    ''' than").
    ''' </summary>
    Public Sub New(fld As String, val As Double, cond As String)
        Me.Field = fld
        Me.Value = val
        Me.Condition = cond
    End Sub

    Private _Condition As String
    Private _Value As Double
    Private _Field As String

    Public Function ValidConditions(ByRef idx) As String
        Return String.Empty
    End Function

    Public Property Condition() As String
        Get
            Return _Condition
        End Get
        Set(ByVal cond As String)
            _Condition = cond
        End Set
    End Property

    ''' <summary>
    ''' Surrounding spaces in the phrase are ignored, so " is less than " gives "&lt;". Any phrase
    ''' not in the list gives an empty string.
    ''' </summary>
    Public ReadOnly Property ConditionSymbol() As String
        Get
            Dim StrReturn As String = String.Empty

            Select Case Trim(Condition)
                Case "equals"
                    StrReturn = "="
                Case "does not equal"
                    ' Excel does not equal is "<>".
                    StrReturn = "<>"
                Case "is greater than"
                    StrReturn = ">"
                Case "is less than"
                    StrReturn = "<"
            End Select

            Return StrReturn
        End Get
    End Property

    Public Property Value() As Double
        Get
            Return _Value
        End Get
        Set(ByVal Val As Double)
            _Value = Val
        End Set
    End Property

    Public Property Field() As String
        Get
            Return _Field
        End Get
        Set(ByVal F As String)
            _Field = F
        End Set
    End Property

End Class
