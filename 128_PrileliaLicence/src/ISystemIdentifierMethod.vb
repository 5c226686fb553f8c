Imports com.softwarekey.Client.Licensing

''' <summary>
''' Describes one named way of identifying a machine: which algorithms it combines, its display
''' order, and hints shown to the user.
''' </summary>
Public Interface ISystemIdentifierMethod
    Property TypeName As String
    Property Index As Integer
    Property TypeDescription As String
    Property Algorithms As List(Of SystemIdentifierAlgorithm)
    Property AdvancedOption As Boolean
    Property UserHint As String
    Property UseFuzzy As Boolean
End Interface
