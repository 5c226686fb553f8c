' Holds a project transaction with project code and expense or revenue type, code and indicator.
' Each backing field starts as an empty string, so a getter returns "" rather than Nothing until a
' value is set.
Imports Prilelia.DTO.Base


Public Class ProjectTransDTO
    Inherits BusinessDTO

    Private _expRevType As String = ""

    Public Property ExpRevType() As String
        Get
            Return _expRevType
        End Get
        Set(ByVal value As String)
            ' The setter stores whatever it is given, Nothing included, so the empty-string
            ' default lasts only until the first assignment.
            _expRevType = value
        End Set
    End Property

    Private _expRevCode As String = ""

    Public Property ExpRevCode() As String
        Get
            Return _expRevCode
        End Get
        Set(ByVal value As String)
            _expRevCode = value
        End Set
    End Property

    Private _projectCode As String = ""

    Public Property ProjectCode() As String
        Get
            Return _projectCode
        End Get
        Set(ByVal value As String)
            _projectCode = value
        End Set
    End Property

    Private _expRevInd As String = ""

    Public Property ExpRevInd() As String
        Get
            Return _expRevInd
        End Get
        Set(ByVal value As String)
            _expRevInd = value
        End Set
    End Property

End Class
