Namespace Standard
    ''' <summary>
    ''' A standard activation is bound to one machine id. ActivationExpiryDate is the offline
    ''' refresh deadline; Nothing means there is none.
    ''' </summary>
    Public Class StandardActivationDto
        Public Property CompanyId As Integer
        Public Property MachineId As String
        Public Property ActivationExpiryDate As Date?
        Public Property Products As List(Of StandardProductDto)
    End Class
End Namespace
