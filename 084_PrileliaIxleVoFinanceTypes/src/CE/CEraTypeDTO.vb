' Plain holder for a retention type code, its description and a GL code. It has no logic, and
' unset strings stay Nothing.
Namespace CE

    Public Class CEraTypeDTO

        Private _RetentionType As String

        Public Property RetentionType() As String
            Get
                Return _RetentionType
            End Get
            Set(ByVal Value As String)
                _RetentionType = Value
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

        Private _GLCode As String

        Public Property GLCode() As String
            Get
                Return _GLCode
            End Get
            Set(ByVal Value As String)
                _GLCode = Value
            End Set
        End Property

    End Class
End Namespace
