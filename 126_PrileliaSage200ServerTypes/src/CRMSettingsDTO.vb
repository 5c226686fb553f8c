Imports System.Runtime.Serialization

''' <summary>
''' Holds the CRM address and credentials, plus the connector switch.
''' </summary>
<DataContract()>
Public Class CRMSettingsDTO

    Public Property URL() As String

    Public Property UserName() As String

    Public Property Password() As String

    Public Property UseConnector() As Boolean

End Class
