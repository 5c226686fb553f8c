' Download record for posting codes, adding nothing to AccountCodeCommonDownloadDTO.
Imports System.Runtime.Serialization


Namespace GL

    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class PostingCodeDownloadDTO
        Inherits AccountCodeCommonDownloadDTO

    End Class

End Namespace
