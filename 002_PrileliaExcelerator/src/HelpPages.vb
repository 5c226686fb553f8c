' Holds help-page addresses as constants. The default and save pages share one root address, while
' the browse and range-definition pages join a shared prefix with a page fragment at compile time.
Imports Prilelia.Excelerator
Namespace Prilelia.Excelerator
Public Module HelpPages
    Public Const HelpDefaultPage As String = "https://help.vendor.example/"
    Public Const HelpBrowsePage As String = "https://help.vendor.example/articles/#" & "!sage-200-excelerator-online-help-publication/introducing-excelerator"
    Public Const HelpSavePage As String = "https://help.vendor.example/"
    Public Const HelpSaveLoadDefPage As String = "https://help.vendor.example/articles/#" & "!sage-200-excelerator-online-help-publication/save-and-load-range-definition"

End Module
End Namespace
