' Reads enterprise add-in definition files by supplying a file-name pattern and a deserializer to
' the generic base DAO. Each file is loaded as an ExtendedExceleratorModuleDef and returned typed
' as the base ExceleratorModuleDef.
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Plugin.Types
Imports Prilelia.Excelerator.Shared

Public Class EnterpriseAssemblyDefinitionsDAO : Inherits AssemblyDefinitionsDAOBase(Of IExClientPluginS1000EE, IExClientCustomGroupS1000EE, ICustomisationStartup)

    Sub New()
        MyBase.New()
        ' Assigned after MyBase.New, so anything the base constructor does runs before this logger
        ' is set.
        Logger = log4net.LogManager.GetLogger("Logger")
    End Sub

    Protected Overrides Function DeserializeExceleratorModule(defPath As String) As ExceleratorModuleDef
        Dim eaDef As ExtendedExceleratorModuleDef
        Try
            ' Loading the derived type lets the extra members be read from the file; callers must
            ' cast the result back to reach them.
            eaDef = ObjectXMLWCFSerializer(Of ExtendedExceleratorModuleDef).Load(defPath)
        Catch ex As Exception
            Throw

        End Try

        Return eaDef

    End Function

    Protected Overrides ReadOnly Property DefinitionFileFormat As String
        Get
            ' The wildcard matches any text in the middle, e.g.
            ' "Prilelia.Enterprise.Reports.AddinDef.xml".
            Return "Prilelia.Enterprise.*.AddinDef.xml"
        End Get
    End Property

    Public Sub MapApplicationDetails()



    End Sub

End Class

''' <summary>
''' Under DataContract, only members marked DataMember are serialized, so ApplicationName is read
''' from the file but IsAuthenticated and IsStartUp are not.
''' </summary>
<Runtime.Serialization.DataContract()>
Public Class ExtendedExceleratorModuleDef : Inherits ExceleratorModuleDef

    Public Sub New()

    End Sub

    Private _ApplicationName As String

    <Runtime.Serialization.DataMember()>
    Public Property ApplicationName() As String
        Get
            Return _ApplicationName
        End Get
        Set(value As String)
            _ApplicationName = value
        End Set
    End Property

    Public Property IsAuthenticated As Boolean

    Public Property IsStartUp As Boolean

End Class
