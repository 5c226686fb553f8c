Imports Prilelia.Excelerator.Shared

''' <summary>
''' The modules' ribbon groups of the IxleVo Standard edition.
''' </summary>
Public Class StandardModuleRibbonLoader
    Inherits ModuleRibbonLoader

    Protected Overrides ReadOnly Property HelpPageRoot As String
        Get
            Return "https://help.prilelia.example/articles/#!sage-v3-1000-excelerator-online-help-publication"
        End Get
    End Property
End Class
