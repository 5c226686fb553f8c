Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common.Cache
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Common.Types.Interfaces

''' <summary>
''' Points the company database provider at the company a batch names before the batch is
''' validated or saved. The company's connection comes from the configuration provider the loader
''' hands in, asked for that company; a batch that names no company keeps the connection the
''' loader opened for the call.
''' </summary>
Public Class CompanyConnectionProvider
    Implements IChangeConnectionProvider

    Public Property SageDBProvider As SageDBProvider
    Public Property ConfigurationProvider As IConfigurationProvider
    Public Property SageCompanyCacheController As ISageCompanyCacheController

    Public Sub ChangeCompany(companyName As String) Implements IChangeConnectionProvider.ChangeCompany
        If String.IsNullOrWhiteSpace(companyName) Then Return
        If ConfigurationProvider Is Nothing Then
            Throw New InvalidOperationException("No connection is known for company " & companyName)
        End If

        ' The handler added last answers last, so the configuration provider looks up this company.
        Dim askedFor As IConfigurationProvider.GetCompanyEventHandler = Sub(ByRef name As String) name = companyName
        Dim connection As ISageConnection
        AddHandler ConfigurationProvider.GetCompany, askedFor
        Try
            connection = ConfigurationProvider.GetConnection()
        Finally
            RemoveHandler ConfigurationProvider.GetCompany, askedFor
        End Try

        With SageDBProvider
            If .ConnectionString <> connection.ConnectionString AndAlso SageCompanyCacheController IsNot Nothing Then
                SageCompanyCacheController.ClearAllSageCompanyCaches()
            End If
            .Modules.Clear()
            For Each config In connection.ModuleConfigList
                If Not String.IsNullOrWhiteSpace(config.ModulePrefix) Then .Modules.Add(config)
            Next
            .Schema = connection.SQLOwner
            .ConnectionString = connection.ConnectionString
        End With
    End Sub

End Class
