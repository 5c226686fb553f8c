''' <summary>
''' Holds a version label and a description, both trimmed when set, plus an error flag and message.
''' All of its string fields start empty.
''' </summary>
<Serializable()> _
Public Class SageVersion

#Region "Public properties"

    Private _SageVersion As String = String.Empty
    Public Property SageVersion() As String
        Get
            Return _SageVersion
        End Get
        Set(ByVal value As String)
            ' Trim rejects Nothing, so these setters never store Nothing; "  x " is stored as "x".
            ' The same holds for Description and ErrorMessage.
            _SageVersion = value.Trim()
        End Set
    End Property

    Private _Description As String = String.Empty
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value.Trim()
        End Set
    End Property

#Region "Error Handling     "

    Private m_bHasError As Boolean = False
    Public Property HasError() As Boolean
        Get
            Return m_bHasError
        End Get
        Set(ByVal value As Boolean)
            m_bHasError = value
        End Set
    End Property
    Private m_sErrorMessage As String = String.Empty
    Public Property ErrorMessage() As System.String
        Get
            Return m_sErrorMessage
        End Get
        Set(ByVal value As System.String)
            m_sErrorMessage = value.Trim().ToString()
        End Set
    End Property
#End Region

#End Region

End Class
