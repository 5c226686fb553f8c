' Six settable analysis code strings, named Code1 to Code6.
Namespace Financial
Public Interface IAnalysisCodes

    Property Code1 As String

    Property Code2 As String

    Property Code3 As String

    Property Code4 As String

    Property Code5 As String

    Property Code6 As String

End Interface
End Namespace
