''' <summary>
''' Base for CompanyProjectDTO. It has no serialization attributes, and Name and Description are
''' stored untrimmed, Nothing by default.
''' </summary>
Public Class ProjectDTO

#Region " Declarations "

    Private _name As String
    Private _description As String

#End Region

#Region " Properties "

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

#End Region

End Class
''' <summary>DTO for transporting company project data over the wire</summary>
Public Class CompanyProjectDTO
    Inherits ProjectDTO

#Region "Declarations "
    ''' <summary>
    ''' Defaults to False, so a project whose flag was never set reads as inactive.
    ''' </summary>
    Private _isActive As Boolean
#End Region

#Region " Properties "

    ''' <summary>
    ''' Areas are classified as active/deactive only in Structure types, Requirement Types and Project areas. Requirement Areas use active/deleted
    ''' </summary>
    Public Property IsActive() As Boolean
        Get
            Return _isActive
        End Get
        Set(ByVal Value As Boolean)
            _isActive = Value
        End Set
    End Property
#End Region


End Class
