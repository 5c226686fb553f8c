Imports System.Runtime.Serialization

Namespace GL
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public MustInherit Class NLPCDownloadDTO
    ''' <summary>
    ''' Each derived class must implement Code and Description, which are marked as serialized data
    ''' members.
    ''' </summary>
    <DataMember()> MustOverride Property Code As String
    <DataMember()> MustOverride Property Description As String
End Class
End Namespace
