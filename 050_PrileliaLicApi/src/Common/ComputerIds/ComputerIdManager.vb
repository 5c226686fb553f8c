Imports System.Security.Cryptography
Imports System.Text
Imports com.softwarekey.Client.Licensing

Namespace Common.ComputerIds

    ''' <summary>
    ''' Identifies this machine for the licence service: the id is a hash of the machine name
    ''' and of what the machine shows of its board and system volume.
    ''' </summary>
    Public Class ComputerIdManager
        Implements IComputerIdManager

        Public Function GetComputerId() As String Implements IComputerIdManager.GetComputerId
            Dim facts As New List(Of String) From {Environment.MachineName}
            For Each algorithm As SystemIdentifierAlgorithm In New SystemIdentifierAlgorithm() {New BiosUuidIdentifierAlgorithm, New HardDiskVolumeSerialIdentifierAlgorithm}
                facts.AddRange(algorithm.GetIdentifiers().Select(Function(i) i.Value))
            Next
            Using sha As SHA256 = SHA256.Create()
                Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(String.Join("|", facts)))).Replace("-", "")
            End Using
        End Function

        Public Function GetComputerName() As String Implements IComputerIdManager.GetComputerName
            Return Environment.MachineName
        End Function

        ''' <summary>
        ''' A Terminal Services or Citrix session names the client machine in CLIENTNAME; a local
        ''' session is its own client.
        ''' </summary>
        Public Function GetClientComputerName() As String Implements IComputerIdManager.GetClientComputerName
            Dim clientName As String = Environment.GetEnvironmentVariable("CLIENTNAME")
            Return If(String.IsNullOrWhiteSpace(clientName), Environment.MachineName, clientName)
        End Function

    End Class

End Namespace
