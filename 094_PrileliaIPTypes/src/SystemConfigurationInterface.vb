' Serializable settings holder for system connection and licensing details: server path, master
' server and database, default database login, a version string, a licence method number and a
' licence folder. It also carries an error flag and message alongside the settings, so one
' instance can hold both values and a failure. Each property only reads or writes its backing
' field, with no checks or conversion.
Option Strict On

<Serializable()> _
Public Class SystemConfigurationInterface

    ''' <summary>
    ''' String fields start as String.Empty, so a new instance returns empty strings rather than
    ''' Nothing until a setter stores Nothing.
    ''' </summary>
    Private _CSServerPath As String = String.Empty
    Private _CSMasterServer As String = String.Empty
    Private _CSMasterDB As String = String.Empty
    Private _DefaultDBUser As String = String.Empty
    Private _DefaultDBPassword As String = String.Empty
    Private _SageVersion As String = String.Empty
    ''' <summary>
    ''' Has no initializer, so LicenceMethod reads 0 until set; no meaning for the numbers is
    ''' defined here.
    ''' </summary>
    Private _LicenceMethod As Integer
    Private _EnterpriseLicenceFolder As String = String.Empty

    ''' <summary>
    ''' HasError and ErrorMessage are independent: setting one does not change the other, so callers
    ''' set both together.
    ''' </summary>
    Private _HasError As Boolean = False
    Private _ErrorMessage As String = String.Empty

    Public Property CSServerPath() As String
        Get
            Return _CSServerPath
        End Get
        Set(ByVal value As String)
            _CSServerPath = value
        End Set
    End Property

    Public Property CSMasterServer() As String
        Get
            Return _CSMasterServer
        End Get
        Set(ByVal value As String)
            _CSMasterServer = value
        End Set
    End Property

    Public Property CSMasterDB() As String
        Get
            Return _CSMasterDB
        End Get
        Set(ByVal value As String)
            _CSMasterDB = value
        End Set
    End Property

    Public Property DefaultDBUser() As String
        Get
            Return _DefaultDBUser
        End Get
        Set(ByVal value As String)
            _DefaultDBUser = value
        End Set
    End Property

    Public Property DefaultDBPassword() As String
        Get
            Return _DefaultDBPassword
        End Get
        Set(ByVal value As String)
            _DefaultDBPassword = value
        End Set
    End Property

    Public Property SageVersion() As String
        Get
            Return _SageVersion
        End Get
        Set(ByVal value As String)
            _SageVersion = value
        End Set
    End Property

    Public Property LicenceMethod() As Integer
        Get
            Return _LicenceMethod
        End Get
        Set(ByVal value As Integer)
            _LicenceMethod = value
        End Set
    End Property

    Public Property EnterpriseLicenceFolder() As String
        Get
            Return _EnterpriseLicenceFolder
        End Get
        Set(ByVal value As String)
            _EnterpriseLicenceFolder = value
        End Set
    End Property

    Public Property HasError() As Boolean
        Get
            Return _HasError
        End Get
        Set(ByVal value As Boolean)
            _HasError = value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            _ErrorMessage = value
        End Set
    End Property

End Class
