Namespace Enterprise
    ''' <summary>
    ''' A licence summary with an added limit on the number of users.
    ''' </summary>
    Public Class EnterpriseLicenceSummary
        Inherits LicenceSummary
        Public Property UserLimit As Integer
    End Class
End Namespace
