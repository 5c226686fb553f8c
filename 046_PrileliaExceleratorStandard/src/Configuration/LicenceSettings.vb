Namespace Configuration
''' <summary>
''' The licence settings: AlgorithmKey chooses the machine identifier method of the licence.
''' </summary>
Public Class LicenceSettings
    Public Property AlgorithmKey As Integer
End Class
End Namespace
