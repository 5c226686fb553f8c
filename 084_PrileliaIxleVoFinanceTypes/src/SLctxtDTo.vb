''' <summary>
''' Holds one line of statement text for an account: the account code, a line number, the text, a
''' statement position and a SingleTextLine value. All are strings with no link between them.
''' </summary>
Public Class SLctxtDTO

#Region " Private declarations "

    Private _singleTextLine As String
    Private _line_number As String
    Private _accountcode As String
    Private _text As String
    Private _statementpos As String

#End Region

    Public Property SingleTextLine() As String
        Get
            Return _singleTextLine
        End Get
        Set(ByVal Value As String)
            _singleTextLine = Value
        End Set
    End Property

    ''' <summary>
    ''' LineNumber is a string, so sorting by it is textual: "10" comes before "9" unless callers
    ''' convert to numbers first.
    ''' </summary>
    Public Property LineNumber() As String
        Get
            Return _line_number
        End Get
        Set(ByVal Value As String)
            _line_number = Value
        End Set
    End Property

    Public Property AccountCode() As String
        Get
            Return _accountcode
        End Get
        Set(ByVal Value As String)
            _accountcode = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property

    Public Property StatementPos() As String
        Get
            Return _statementpos
        End Get
        Set(ByVal Value As String)
            _statementpos = Value
        End Set
    End Property
End Class
