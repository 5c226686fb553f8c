''' <summary>
''' Two format choices: Binary (0) and Document (1).
''' </summary>
Public Enum SerializedFormat
    Binary
    Document
End Enum
