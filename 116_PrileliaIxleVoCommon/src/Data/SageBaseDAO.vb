' Supplies the common plumbing for data access objects tied to one module: the Spring ADO
' template, the company cache, module-qualified table names, query builders and a cached database
' helper. Table names get the provider's module prefix, and CreateQueryBuilder hands that
' resolution to each builder so queries name the right tables. The parameter-setting methods work
' on CurrentParams, which callers must assign first. DataAccessed is a counter that subclasses
' raise on each database read.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Framework.Helper
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Types

Namespace Data
Public MustInherit Class SageBaseDAO
    Inherits DataHelper2
    Implements ICacheDataAccessed

    ''' <summary>
    ''' Exposes the base AdoTemplate under this name for configuration.
    ''' </summary>
    Public Property SageAdoTemplate As Spring.Data.Generic.AdoTemplate
        Get
            Return MyBase.AdoTemplate
        End Get
        Set(ByVal value As Spring.Data.Generic.AdoTemplate)
            MyBase.AdoTemplate = value
        End Set
    End Property

    Public Property SageCompanyCache As Spring.Caching.ICache
    Protected Property SageModule As SageModules
    Public Property SageConfig As Types.Interfaces.ISageConfiguration
    Public Property ProjectConfig As Types.Interfaces.IProjectConfiguration

    Public Sub New(ByVal sageModule As SageModules, ByVal sageDbProvider As Spring.Data.Common.IDbProvider)
        Me.New(sageModule)
        DbProvider = sageDbProvider
    End Sub
    Public Sub New(ByVal sageModule As SageModules)
        _SageModule = sageModule
    End Sub
    Public Function GetModulePath() As String
        Return GetModulePath(CType(MyBase.DbProvider, SageConfiguration.SageDBProvider), SageModule)
    End Function
    ''' <summary>
    ''' Returns the module's prefix when the provider has the module configured, otherwise an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetModulePath(ByVal dbProv As SageConfiguration.SageDBProvider, ByVal sageMod As SageModules) As String
        Dim modulePrefix As String = String.Empty
        If dbProv.Modules.Contains(sageMod) Then
            modulePrefix = dbProv.Modules.Item(sageMod).ModulePrefix
        End If
        Return modulePrefix
    End Function
    Protected Function FullTableName(ByVal tableName As String) As String
        Return CType(MyBase.DbProvider, SageConfiguration.SageDBProvider).FullTableName(GetModulePath(), tableName)
    End Function
    Protected Overrides Function GetData(ByVal sqlStatement As String, ByVal params() As System.Data.IDataParameter) As System.Data.DataSet
        Return MyBase.GetData(sqlStatement, params)
    End Function
    Public Property DataAccessed As Integer Implements Prilelia.API.Types.Interfaces.ICacheDataAccessed.DataAccessed

    Public Function ConvertParameterString(ByVal paramString As String, ByVal params As Spring.Data.Common.IDbParameters) As String
        Dim RVal As String = paramString
        For Each d As System.Data.IDataParameter In params.DataParameterCollection
            ReplaceFirst(RVal, d.ParameterName)
        Next
        Return RVal
    End Function
    Private Sub ReplaceFirst(ByRef source As String, ByVal withString As String)
        ' With no "?" left, IndexOf returns -1 and StringBuilder.Replace throws
        ' ArgumentOutOfRangeException, so the text needs at least as many "?" as there are
        ' parameters.
        Dim index As Integer = source.IndexOf("?")
        Dim sb As New Text.StringBuilder(source)
        sb.Replace("?", withString, index, 1)

        source = sb.ToString()
    End Sub
    Private _currentParams As Spring.Data.Common.IDbParameters
    Public Property CurrentParams As Spring.Data.Common.IDbParameters
        Get
            Return _currentParams
        End Get
        Set(Value As Spring.Data.Common.IDbParameters)
            _currentParams = Value
        End Set
    End Property
    Protected Sub SetDateParam(ByVal paramName As String, ByVal dateVal As System.Nullable(Of Date))
        ' Parameters are looked up in CurrentParams as "@" plus the name, and a missing date is
        ' written as DBNull.
        Dim p As System.Data.IDataParameter = _currentParams("@" + paramName)
        If dateVal.HasValue = False Then
            p.Value = DBNull.Value
        Else
            p.Value = dateVal
        End If
    End Sub
    Public Sub SetStringParam(ByVal paramName As String, ByVal value As String)
        Dim p As System.Data.IDataParameter = _currentParams("@" + paramName)
        ' Nothing is stored as an empty string rather than DBNull.
        If value Is Nothing Then
            p.Value = String.Empty
        Else
            p.Value = value
        End If
    End Sub
    Public Sub SetDoubleParam(ByVal paramName As String, ByVal value As Double)
        Dim p As System.Data.IDataParameter = _currentParams("@" + paramName)
        p.Value = value
    End Sub
    Public Sub SetParam(ByVal field As String, ByVal value As String)
        Me.SetStringParam(field, value)
    End Sub
    Public Sub SetParam(ByVal field As String, ByVal value As Double)
        Me.SetDoubleParam(field, value)
    End Sub
    Public Sub SetParam(ByVal field As String, ByVal value As Double?)
        ' A nullable with no value throws InvalidOperationException here, unlike the date
        ' overload, which writes DBNull.
        Me.SetDoubleParam(field, value.Value)
    End Sub
    Public Sub SetParam(ByVal field As String, ByVal dateVal As Date?)
        SetDateParam(field, dateVal)
    End Sub

    ''' <summary>
    ''' The parameterless constructor sets no provider factory, so only the Oracle case gets one
    ''' here. Each builder resolves table names through this DAO's FullTableName.
    ''' </summary>
    Protected Overridable Function CreateQueryBuilder(Of T As {SageQueryBuilder, New})() As T
        Dim qb As T = New T()
        If IsOracle Then
            qb.SetDbProviderFactory(System.Data.Common.DbProviderFactories.GetFactory("Oracle.DataAccess.Client"))
        End If
        qb.FullTableNameFunc = AddressOf Me.FullTableName
        qb.SageConfig = Me.SageConfig
        qb.ProjectConfig = Me.ProjectConfig
        Return qb
    End Function

    Protected Function GetDBHelper(Of TDTO As Types.Data.Master.SageBusinessDTO)(ByVal createFunc As Func(Of DBHelper(Of TDTO))) As DBHelper(Of TDTO)

        ' There is one helper per DTO type name in a cache. Every DAO sharing SageCompanyCache
        ' reuses the first one created, with the configuration and provider of the DAO that
        ' created it.
        Dim cacheKeyAsString = GetType(TDTO).Name + "_MasterDbHelper"
        Dim cachedDbHelper As DBHelper(Of TDTO) = SageCompanyCache.Get(cacheKeyAsString)

        If cachedDbHelper Is Nothing Then
            cachedDbHelper = createFunc.Invoke()
            cachedDbHelper.SageConfig = SageConfig
            cachedDbHelper.ProjectConfig = ProjectConfig
            cachedDbHelper.SageDBProvider = CType(MyBase.DbProvider, SageConfiguration.SageDBProvider)
            cachedDbHelper.SageModules = SageModule

            SageCompanyCache.Insert(cacheKeyAsString, cachedDbHelper)
        End If
        Return cachedDbHelper

    End Function

    Protected Function StrBlkIfNull(ByVal val As Object) As String
        If val Is Nothing Then
            Return String.Empty
        Else
            ' Trailing blanks are removed, e.g. "ABC   " becomes "ABC".
            Return val.ToString.TrimEnd
        End If
    End Function

    Protected Function DblZeroIfNull(ByVal dbl As Double?) As Double
        If dbl.HasValue = False Then
            Return 0
        Else
            Return dbl.Value
        End If
    End Function

End Class

End Namespace
