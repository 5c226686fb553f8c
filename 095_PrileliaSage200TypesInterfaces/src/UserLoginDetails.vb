' Mutable holder for one login: user name, password, remember-me flag, active company, company
' password, authenticated flag, and a string-keyed map of companies. Every property passes
' straight through to its backing field, so nothing is validated or copied. Only the map is
' created lazily, on first read.
Imports Prilelia.API.Types.Models

Public Class UserLoginDetails

    Private _UserName As String

    Private _Password As String
    Private _ActiveCompany As CompanyDetailDTO
    ''' <summary>
    ''' Stays Nothing until MappedCompanyWithExcelerator is first read, so always reach it through
    ''' that property.
    ''' </summary>
    Private _mappedCompanyWithExcelerator As Dictionary(Of String, CompanyDetailDTO)
    Private _CompanyPassword As String
    Private _RememberMe As Boolean
    Private _IsAuthenticated As Boolean

    ''' <summary>
    ''' Leaves every field at its default: strings and the company are Nothing, and both flags are
    ''' False.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(userName As String, password As String, rememberMe As Boolean)
        Me.UserName = userName
        Me.Password = password
        Me.RememberMe = rememberMe
    End Sub

    Public Property UserName() As String
        Get
            Return Me._UserName
        End Get
        Set(value As String)
            Me._UserName = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set(value As String)
            Me._Password = value
        End Set
    End Property
    Public Property ActiveCompany() As CompanyDetailDTO
        Get
            Return Me._ActiveCompany
        End Get
        Set(value As CompanyDetailDTO)
            Me._ActiveCompany = value
        End Set
    End Property

    Public ReadOnly Property MappedCompanyWithExcelerator As Dictionary(Of String, CompanyDetailDTO)
        Get

            ' Creates the dictionary on first access and keeps it. Callers then always get the
            ' same non-Nothing instance, and because there is no setter they fill it by mutation.
            Me._mappedCompanyWithExcelerator = If(Me._mappedCompanyWithExcelerator, New Dictionary(Of String, CompanyDetailDTO))

            Return Me._mappedCompanyWithExcelerator
        End Get

    End Property

    Public Property CompanyPassword() As String
        Get
            Return Me._CompanyPassword
        End Get
        Set(value As String)
            Me._CompanyPassword = value
        End Set
    End Property

    Public Property RememberMe() As Boolean
        Get
            Return Me._RememberMe
        End Get
        Set(value As Boolean)
            Me._RememberMe = value
        End Set
    End Property


    Public Property IsAuthenticated() As Boolean
        Get
            Return Me._IsAuthenticated
        End Get
        Set(value As Boolean)
            Me._IsAuthenticated = value
        End Set
    End Property
End Class
