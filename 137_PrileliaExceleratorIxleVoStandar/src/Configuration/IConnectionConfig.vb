' Contract for loading, defaulting and saving the connection settings section that the connection
' form edits.
Namespace Configuration
Public Interface IConnectionConfig
    Function GetSection() As ConnectionSection
    Sub SetDefaultConnection(ByVal currentSection As ConnectionSection)
    Sub SaveSection(ByVal connSettings As ConnectionSection)
End Interface

End Namespace
