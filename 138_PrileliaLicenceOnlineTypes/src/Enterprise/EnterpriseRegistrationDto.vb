Namespace Enterprise
    ''' <summary>
    ''' Holds an enterprise registration: machine id, computer name and earlier machine ids.
    ''' </summary>
    Public Class EnterpriseRegistrationDto
        Public Property MachineId As String
        Public Property ComputerName As String
        Public Property OldMachineIds As List(Of String)
    End Class
End Namespace
