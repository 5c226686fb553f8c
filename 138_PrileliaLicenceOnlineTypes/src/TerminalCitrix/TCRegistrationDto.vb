' Holds a server name, current machine ID and old machine IDs.
Namespace TerminalCitrix
    Public Class TCRegistrationDto
        Public Property ServerName As String
        Public Property MachineId As String
        Public Property OldMachineIds As List(Of String)
    End Class
End Namespace
