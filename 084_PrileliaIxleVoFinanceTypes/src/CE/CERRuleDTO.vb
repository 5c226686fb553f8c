' Holds one rounding rule: rule code, description, method, the UseTransDp flag and the smallest
' unit. It defines equality as a match on all five fields.
Namespace CE

    Public Class CERRuleDTO
        Private _RoundRule As String

        Public Property RoundRule() As String
            Get
                Return _RoundRule
            End Get
            Set(ByVal Value As String)
                _RoundRule = Value
            End Set
        End Property

        Private _Description As String

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

        Private _RoundMethod As String

        Public Property RoundMethod() As String
            Get
                Return _RoundMethod
            End Get
            Set(ByVal Value As String)
                _RoundMethod = Value
            End Set
        End Property

        Private _UseTransDp As String

        Public Property UseTransDp() As String
            Get
                Return _UseTransDp
            End Get
            Set(ByVal Value As String)
                _UseTransDp = Value
            End Set
        End Property

        Private _SmallestUnit As Double

        Public Property SmallestUnit() As Double
            Get
                Return _SmallestUnit
            End Get
            Set(ByVal Value As Double)
                _SmallestUnit = Value
            End Set
        End Property


        ''' <summary>
        ''' obj must be a non-null CERRuleDTO. CType throws for any other type, and a Nothing
        ''' argument fails on the first property read.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim rrobj As CERRuleDTO
            rrobj = CType(obj, CERRuleDTO)
            ' VB string <> treats Nothing and "" as equal, so an unset field matches an empty one.
            If Me.RoundMethod <> rrobj.RoundMethod Then
                Return False
            ElseIf Me.RoundRule <> rrobj.RoundRule Then
                Return False
            ElseIf Me.Description <> rrobj.Description Then
                Return False
            ElseIf Me.UseTransDp <> rrobj.UseTransDp Then
                Return False
            ElseIf Me.SmallestUnit <> rrobj.SmallestUnit Then
                Return False
            End If
            Return True
        End Function


    End Class
End Namespace
