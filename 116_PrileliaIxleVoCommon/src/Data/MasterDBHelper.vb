' Base for the database helpers MasterCodeDAO caches; the empty constructor leaves provider,
' module and configuration for SageBaseDAO.GetDBHelper to assign.
Namespace Data
Public MustInherit Class MasterDBHelper(Of TDTO As Types.Data.Master.MasterRecordDTO)
    Inherits DBHelper(Of TDTO)

    Public Sub New(ByVal dbprov As SageConfiguration.SageDBProvider, ByVal sageMod As Types.SageModules, ByVal projectConf As Types.Interfaces.IProjectConfiguration, ByVal sageConf As Types.Interfaces.ISageConfiguration)
        MyBase.New(dbprov, sageMod, projectConf, sageConf)
    End Sub
    Public Sub New()

    End Sub

End Class
End Namespace
