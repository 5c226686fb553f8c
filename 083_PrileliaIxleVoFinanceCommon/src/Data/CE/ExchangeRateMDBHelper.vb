' Maps ExchangeRateDTO objects to rows of the ceratem table for the shared master-table helper. It
' also builds the parameterised where clauses and the parameter sets used to find one rate row.
' The bindings convert spot dates between dates and Julian numbers, and convert periods between
' "A" and "19". The SQL builders use @Base, @Currency, @Type, @Year, @SpotDate and @Period, and
' the parameter builders create parameters with exactly those names, so each clause must be paired
' with a parameter set that covers all its placeholders. Updates go through UpdateWhereCondition,
' which pairs the full key clause with the full parameter set.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data.Common
Imports Prilelia.API.Framework

Namespace Data.CE
Public Class CERateDBHelper
    Inherits MasterDBHelper(Of ExchangeRateDTO)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the provider, module and configurations on the base class. Every DbParametersBuilder
    ''' below is created from SageDBProvider, so it must be set before any BaseParameters overload
    ''' is called.
    ''' </summary>
    Public Sub New(ByVal dbprov As Prilelia.IxleVo.Common.SageConfiguration.SageDBProvider, _
                    ByVal sageMod As Prilelia.IxleVo.Common.Types.SageModules, _
                    ByVal projectConf As Prilelia.IxleVo.Common.Types.Interfaces.IProjectConfiguration, _
                    ByVal sageConf As Prilelia.IxleVo.Common.Types.Interfaces.ISageConfiguration)
        Me.SageDBProvider = dbprov
        Me.SageModules = sageMod
        Me.ProjectConfig = projectConf
        Me.SageConfig = sageConf
    End Sub

    Private _CERateDAO As ICERateDAO
    Public Property CERateDAO() As ICERateDAO
        Get
            Return _CERateDAO
        End Get
        Set(ByVal value As ICERateDAO)
            _CERateDAO = value
        End Set
    End Property

    ''' <summary>
    ''' The fully qualified ceratem name, used as the group key when the bindings are registered.
    ''' </summary>
    Protected ReadOnly Property MasterTableName() As String
        Get
            Return FullTableName("ceratem")
        End Get
    End Property

    Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
        Dim dtoToDB = New DTOToDBBindings()
        dtoToDB.AddForGroup(MasterTableName, CreateCERateDTOToDBBinding())
        Return dtoToDB
    End Function

    Protected Overrides Function UpdateWhereCondition(ByVal tableName As String, _
                            ByVal masterTableDTO As ExchangeRateDTO, _
                            ByVal paramsForChanges As Prilelia.IxleVo.Common.Data.MasterTablesUpdateResults) As String
        With masterTableDTO
            AddBaseParameters(_UpdateDBParameterBuilder, .Year, .Base, .Code, .Type, .SpotDate, .Period)
        End With
        Return Me.FullWhereSQL()
    End Function


    ''' <summary>
    ''' Base, Code and Type map straight to the currency columns. Period and SpotDate go through
    ''' converters. Year and ExchangeRate map directly. Description and Frequency are bound in
    ''' Static mode.
    ''' </summary>
    Private Function CreateCERateDTOToDBBinding() As DTOToDBBindings
        Dim dtoToDB As New DTOToDBBindings From {
            {"Base", "currency_base"},
            {"Code", "currency_code"},
            {"Type", "currency_type"}
        }
        dtoToDB.Add(New DTOBinding("Period", "period", New ConvertExRatePeriod))
        dtoToDB.Add(New DTOBinding("SpotDate", "spot_date", New ConvertSpotDate))
        dtoToDB.Add("Year", "currency_year")
        dtoToDB.Add("ExchangeRate", "exchange_rate")
        dtoToDB.Add(New DTOBinding("Description", "currency_desc", DTOBindingMode.Static))
        dtoToDB.Add(New DTOBinding("Frequency", "frequency", DTOBindingMode.Static))
        ExcludeSaveStatusFields(dtoToDB)
        Return dtoToDB
    End Function

    ''' <summary>
    ''' Converts between the DTO's date and the Julian number stored in spot_date.
    ''' </summary>
    Private Class ConvertSpotDate
        Inherits ConversionBinder

        Public Overrides Function ConvertFrom(ByVal value As Object) As Object
            If value IsNot Nothing Then
                ' The stored value is converted to Integer before APIUtils turns it into a date. A
                ' Nothing value maps back to Nothing.
                Dim JDate As Integer = value
                Return APIUtils.FromJulianDate(JDate)
            End If
            Return Nothing
        End Function

        Public Overrides Function ConvertTo(ByVal value As Object) As Object
            ' Writes go through SpotDateString, so a date becomes its Julian number right-aligned
            ' in eight characters, and Nothing becomes eight spaces.
            Return CERateDBHelper.SpotDateString(value)
        End Function
    End Class

#Region "SQL"
    ''' <summary>
    ''' Adds spot date and period to the base-and-year clause, covering all six key columns. It
    ''' needs the parameter set from AllParameters or from the six-argument BaseParameters.
    ''' </summary>
    Public Function FullWhereSQL() As String
        Return Me.BaseWithYearWhereSQL & " and spot_date=@SpotDate and period=@Period"
    End Function

    Public Function BaseWhereSQL() As String
        Return " where currency_base=@Base and  currency_code=@Currency and currency_type=@Type "
    End Function

    Public Function BaseWithYearWhereSQL() As String
        Return BaseWhereSQL() & " and currency_year=@Year "
    End Function
#End Region

#Region "Parameters"

    ''' <summary>
    ''' Takes the DTO's Code as the currency value and leaves out spot date and period.
    ''' </summary>
    Public Function BaseParameters(ByVal rateDTO As CERateDTO) As IDbParametersBuilder
        Return BaseParameters(rateDTO.Year, rateDTO.Base, rateDTO.Code, rateDTO.Type)
    End Function

    Public Function BaseParameters(ByVal year As String, ByVal base As String, ByVal currency As String, ByVal type As String) As IDbParametersBuilder
        Dim builder = New DbParametersBuilder(Me.SageDBProvider)
        AddBaseParameters(builder, year, base, currency, type)
        Return builder
    End Function

    ''' <summary>
    ''' Adds Base, Currency and Type, then Year with no size set. This set matches
    ''' BaseWithYearWhereSQL.
    ''' </summary>
    Public Function AddBaseParameters(ByVal builder As IDbParametersBuilder, ByVal year As String, ByVal base As String, ByVal currency As String, ByVal type As String) As IDbParametersBuilder
        Me.AddBaseParameters(builder, base, currency, type)
        builder.Create _
                .Name("Year") _
                .Type(DbType.String) _
                .Value(year)
        Return builder
    End Function

    Public Function BaseParameters(ByVal year As String, ByVal base As String, ByVal currency As String, ByVal type As String, ByVal period As String) As IDbParametersBuilder
        Dim builder = New DbParametersBuilder(Me.SageDBProvider)
        AddBaseParameters(builder, year, base, currency, type, period)
        Return builder
    End Function

    ''' <summary>
    ''' Period is sized to two characters. Nothing becomes an empty string, "A" is stored as "19"
    ''' through ConvertExRatePeriod, and other values pass unchanged. This set has no SpotDate, so
    ''' it does not cover FullWhereSQL.
    ''' </summary>
    Public Function AddBaseParameters(ByVal builder As IDbParametersBuilder, ByVal year As String, ByVal base As String, ByVal currency As String, ByVal type As String, ByVal period As String) As IDbParametersBuilder
        Me.AddBaseParameters(builder, year, base, currency, type)
        builder.Create _
                .Name("Period") _
                .Type(DbType.String) _
                .Size(2) _
                .Value(If(period Is Nothing, _
                          String.Empty, _
                          New ConvertExRatePeriod().ConvertTo(period)))
        Return builder
    End Function

    ''' <summary>
    ''' The core shared by every overload. It adds Base and Currency sized to three characters and
    ''' Type sized to two, in that order.
    ''' </summary>
    Private Function AddBaseParameters(ByVal builder As IDbParametersBuilder, ByVal base As String, ByVal currency As String, ByVal type As String) As IDbParametersBuilder
        With builder
            .Create _
                .Name("Base") _
                .Type(DbType.String) _
                .Size(3) _
                .Value(base)
            .Create _
                .Name("Currency") _
                .Type(DbType.String) _
                .Size(3) _
                .Value(currency)
            .Create _
                .Name("Type") _
                .Type(DbType.String) _
                .Size(2) _
                .Value(type)
        End With
        Return builder
    End Function

    Public Function BaseParameters(ByVal base As String, ByVal currency As String, ByVal type As String, ByVal spotDate As Date?) As IDbParametersBuilder
        Dim builder = New DbParametersBuilder(Me.SageDBProvider)
        AddBaseParameters(builder, base, currency, type, spotDate)
        Return builder
    End Function

    ''' <summary>
    ''' Builds the set without Year, so it does not cover BaseWithYearWhereSQL.
    ''' </summary>
    Public Sub AddBaseParameters(ByVal builder As IDbParametersBuilder, ByVal base As String, ByVal currency As String, ByVal type As String, ByVal spotDate As Date?)
        Me.AddBaseParameters(builder, base, currency, type)
        Me.AddSpotDateParameter(builder, spotDate)
    End Sub

    ''' <summary>
    ''' Builds all six parameters that FullWhereSQL needs from a CERateDTO.
    ''' </summary>
    Public Function AllParameters(ByVal rateDTO As CERateDTO) As IDbParametersBuilder
        With rateDTO
            Return BaseParameters(.Year, .Base, .Code, .Type, .SpotDate, .Period)
        End With
    End Function

    Public Function BaseParameters(ByVal year As String, ByVal base As String, ByVal currency As String, ByVal type As String, ByVal spotDate As Date?, ByVal period As String) As IDbParametersBuilder
        Dim builder = New DbParametersBuilder(Me.SageDBProvider)
        AddBaseParameters(builder, year, base, currency, type, spotDate, period)
        Return builder
    End Function

    ''' <summary>
    ''' Same as the year-and-period overload, plus SpotDate, which is added before Period.
    ''' </summary>
    Public Function AddBaseParameters(ByVal builder As IDbParametersBuilder, ByVal year As String, ByVal base As String, ByVal currency As String, ByVal type As String, ByVal spotDate As Date?, ByVal period As String) As IDbParametersBuilder
        Me.AddBaseParameters(builder, year, base, currency, type)
        Me.AddSpotDateParameter(builder, spotDate)
        builder.Create _
                .Name("Period") _
                .Type(DbType.String) _
                .Size(2) _
                .Value(If(period Is Nothing, _
                          String.Empty, _
                          New ConvertExRatePeriod().ConvertTo(period)))
        Return builder
    End Function

    Private Sub AddSpotDateParameter(ByVal builder As IDbParametersBuilder, ByVal spotDate As Date?)
        If spotDate.HasValue Then
            builder.Create _
                    .Name("SpotDate") _
                    .Type(DbType.String) _
                    .Size(8) _
                    .Value(SpotDateString(spotDate))
        Else
            builder.Create _
                    .Name("SpotDate") _
                    .Type(DbType.String) _
                    .Size(8) _
                    .Value("")

        End If
    End Sub

    ''' <summary>
    ''' Example: a date whose Julian number is 12345 becomes "   12345", three spaces followed by
    ''' the digits. PadLeft does not shorten longer numbers, and no date gives eight spaces.
    ''' </summary>
    Public Shared Function SpotDateString(ByVal spotDate As Date?) As String
        If spotDate.HasValue Then
            Return APIUtils.JulianDate(spotDate.Value).ToString.PadLeft(8)
        Else
            Return New String(" "c, 8)
        End If
    End Function
#End Region


End Class

''' <summary>
''' Turns the period "19" read from the database into "A", and turns "A" back into "19" on write.
''' Every other value passes through unchanged.
''' </summary>
Public Class ConvertExRatePeriod
    Inherits ConversionBinder

    Public Overrides Function ConvertFrom(ByVal value As Object) As Object
        If value = "19" Then
            Return "A"
        Else
            Return value
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal value As Object) As Object
        If value = "A" Then
            Return "19"
        Else
            Return value
        End If
    End Function

End Class
End Namespace
