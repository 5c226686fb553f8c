' Carries the data for a connection test: the connection details being tested and an error
' description that can be set later. The constructor does not keep the caller's
' DBConnectionDetails reference. Instead it passes it to CopyFrom on the instance's own object.
Imports Prilelia.IxleVo.Common.SageConfiguration

''' -----------------------------------------------------------------------------
''' <summary>
''' 	Arguments for the TestConnection event
''' </summary>
''' -----------------------------------------------------------------------------
Public NotInheritable Class TestConnectionEventArgs
    Inherits EventArgs


#Region " Private Properties "

    Private _ErrorDescription As String

    ''' <summary>
    ''' Created with the field so the constructor has an object to call CopyFrom on. Assigning the
    ''' property replaces this object entirely.
    ''' </summary>
    Private _DBConnectionDetails As New DBConnectionDetails

#End Region


#Region " Public Properties "
    ''' <summary>
    ''' 	Error description
    ''' </summary>
    Public Property ErrorDescription() As String
        Get
            Return _ErrorDescription
        End Get
        Set(ByVal value As String)
            _ErrorDescription = value
        End Set
    End Property

    ''' <summary>
    ''' 	The connection details
    ''' </summary>
    Public Property DBConnectionDetails() As DBConnectionDetails
        Get
            Return _DBConnectionDetails
        End Get
        Set(ByVal value As DBConnectionDetails)
            _DBConnectionDetails = value
        End Set
    End Property

#End Region


#Region " Constructors "

    ''' <summary>
    ''' 	Constructor
    ''' </summary>
    ''' <param name="DBConnectionDetails">Connection details</param>
    Public Sub New(ByVal DBConnectionDetails As DBConnectionDetails)
        ' Acts on the pre-made field object, so what ends up here is decided by CopyFrom rather
        ' than by sharing the caller's instance.
        Me.DBConnectionDetails.CopyFrom(DBConnectionDetails)
    End Sub

#End Region


End Class
