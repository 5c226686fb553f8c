Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Core
    ''' <summary>
    ''' Base of the IxleVo server objects that work from the company's system keys (SageConfig)
    ''' and installed projects (ProjectConfig), both set from the object definitions.
    ''' </summary>
    Public MustInherit Class SageBusinessObject
        Public Property SageConfig As ISageConfiguration
        Public Property ProjectConfig As IProjectConfiguration
    End Class
End Namespace
