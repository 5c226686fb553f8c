''' <summary>
''' Data access contract: read all records, or one selected by an ecVATReg value.
''' </summary>
Public Interface IEcvregmDAO

    Function GetData() As IList(Of EcvregmDTO)
    Function GetData(ecVATReg As String) As EcvregmDTO

End Interface
