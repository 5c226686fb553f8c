Imports Prilelia.Excelerator.Plugin.Types
Imports Prilelia.Excelerator.Shared

''' <summary>
''' The module definitions of the IxleVo Standard edition: the files
''' Prilelia.Standard.*.AddinDef.xml installed beside the add-in.
''' </summary>
Public Class AssemblyDefinitionsDAO
    Inherits AssemblyDefinitionsDAOBase(Of IExClientPlugin, IExClientCustomGroup, ICustomisationStartup)

    Public Sub New()
        Logger = log4net.LogManager.GetLogger("Logger")
    End Sub

    Protected Overrides ReadOnly Property DefinitionFileFormat As String
        Get
            Return "Prilelia.Standard.*.AddinDef.xml"
        End Get
    End Property
End Class
