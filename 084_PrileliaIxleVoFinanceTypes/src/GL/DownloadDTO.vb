' Abstract data-contract base for download records, supplying the serialized Reference that every
' derived download type inherits.
Imports System.Runtime.Serialization

Namespace GL
    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public MustInherit Class DownloadDTO

        Protected Sub New()

        End Sub

        <DataMember()>
        Public Property Reference As String

    End Class
End Namespace
