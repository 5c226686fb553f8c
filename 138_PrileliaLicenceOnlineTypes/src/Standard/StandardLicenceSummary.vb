Namespace Standard
    ''' <summary>
    ''' A licence summary that also records whether the product is a demo.
    ''' </summary>
    Public Class StandardLicenceSummary
        Inherits LicenceSummary
        Public Property IsDemo As Boolean
    End Class
End Namespace
