' Maps a business DTO's properties onto Sage database columns in both directions, using a binding
' table that each subclass builds and that is cached per instance. On the read side, PopulateDTO
' walks the DTO with a DTOIterator and copies each bound column from a NullMappingDataReader,
' noting which tables returned non-null data. On the write side, CreateNewFieldsList (every field)
' or CreateChangedFieldsList (only differing fields) fills the shared _paramsForChangedValues with
' per-table parameter lists. GenerateInsertSQL and GenerateUpdateSQL then turn those lists into
' parameterized SQL. ProjectConfig and SageConfig must be assigned before any of this, because
' their setters derive the flags, and subclasses must supply the bindings and the UPDATE WHERE
' clause.
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Framework.Security
Imports Prilelia.API.Types
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Common.Data.SageBaseDAO
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports System.Text

Namespace Data
    ''' <summary>
    ''' TDTO must be a SageBusinessDTO, which supplies the Original snapshot used for change
    ''' detection and the RecordsFound list filled on load. Subclasses must implement
    ''' CreateDTOToDBBindings and UpdateWhereCondition.
    ''' </summary>
    Public MustInherit Class DBHelper(Of TDTO As Types.Data.Master.SageBusinessDTO)

#Region "Properties"
        Public Property SageDBProvider As SageDBProvider
        Public Property SageModules As SageModules
        Private Property _projectConfig As IProjectConfiguration
        Private _sageConfig As ISageConfiguration

        ''' <summary>
        ''' Set by the SageConfig setter from the PR_INSTAL setting, and read again at the start of
        ''' CreateNewFieldsList.
        ''' </summary>
        Protected ReadOnly Property PRInstalled As Boolean
        ''' <summary>
        ''' These three flags are copied from ProjectConfig only when that property is assigned, so
        ''' later changes inside the same configuration object are not seen until it is assigned
        ''' again.
        ''' </summary>
        Protected ReadOnly Property DA0512 As Boolean
        Protected ReadOnly Property DA0533 As Boolean
        Protected ReadOnly Property DA0534 As Boolean

        Public Property ProjectConfig As IProjectConfiguration
            Get
                Return _projectConfig
            End Get
            Set(value As IProjectConfiguration)
                _projectConfig = value
                ' Reads back through the property just set, so assigning Nothing throws a
                ' NullReferenceException here.
                _DA0512 = ProjectConfig.DA0512
                _DA0533 = ProjectConfig.DA0533
                _DA0534 = ProjectConfig.DA0534
            End Set
        End Property

        Public Property SageConfig As ISageConfiguration
            Get
                Return _sageConfig
            End Get
            Set(value As ISageConfiguration)
                _sageConfig = value
                ' Dereferences the new value at once, so assigning Nothing throws here as well.
                _PRInstalled = _sageConfig.GetBool("PR_INSTAL")
            End Set
        End Property

        ''' <summary>
        ''' This list contains the tables which contain data for the current masterTable record.
        ''' This is used to help determine record enablement in the masterTable record.
        ''' </summary>
        Private _TablesWithRecordsFound As New List(Of String)

#End Region


        ''' <summary>
        ''' Assigns through the properties rather than the backing fields, so the derived
        ''' PRInstalled and DA flags are filled in during construction.
        ''' </summary>
        Public Sub New(dbprov As SageDBProvider, sageMod As SageModules, projectConf As IProjectConfiguration, sageConf As ISageConfiguration)
            SageDBProvider = dbprov
            SageModules = sageMod
            ProjectConfig = projectConf
            SageConfig = sageConf
        End Sub
        ''' <summary>
        ''' Leaves the provider, modules and both configurations unset; callers must assign them
        ''' before calling FullTableName, CreateNewFieldsList or the SQL generators.
        ''' </summary>
        Public Sub New()

        End Sub

        Protected Function FullTableName(tableName As String) As String
            ' Qualifies the bare table name with the module path that GetModulePath computes from
            ' the current provider and modules.
            Return SageDBProvider.FullTableName(GetModulePath(SageDBProvider, SageModules), tableName)
        End Function

        Private Property _DTOToDBBindings As DTOToDBBindings
        ''' <summary>
        ''' This function creates or retrieves the current DTOToDBBindings. If the cached version is not
        ''' defined, a new DTOToDBBindings object is created by CreateDTOToDBBindings and assigned to _DTOToDBBindings
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDTOToDBBindings() As DTOToDBBindings
            ' Builds the bindings on the first call and reuses them afterwards, so
            ' CreateDTOToDBBindings runs once per instance unless it returns Nothing.
            If _DTOToDBBindings Is Nothing Then
                _DTOToDBBindings = CreateDTOToDBBindings()
            End If
            Return _DTOToDBBindings
        End Function
        ''' <summary>
        ''' Subclasses declare every DTO property path here, with its table, column and mode;
        ''' ExcludeSaveStatusFields is a helper for the status properties.
        ''' </summary>
        Protected MustOverride Function CreateDTOToDBBindings() As DTOToDBBindings

        Public Overridable Function IgnoreThisTable(tableName As String) As Boolean
            ' Returns True only when the table has an entry in SpecialTableProperties flagged
            ' IsMissing or InActive; a table with no entry is never ignored.
            If (GetDTOToDBBindings().SpecialTableProperties.ContainsKey(tableName) AndAlso (GetDTOToDBBindings().SpecialTableProperties.Item(tableName).HasFlag(DTOBindingMode.IsMissing) Or GetDTOToDBBindings().SpecialTableProperties.Item(tableName).HasFlag(DTOBindingMode.InActive))) Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Hook that lets a subclass skip saving a table for a given DTO; the base always agrees,
        ''' and no method in this class calls it.
        ''' </summary>
        Protected Overridable Function SaveThisTable(tableName As String, businessDTO As TDTO) As Boolean
            Return True
        End Function

#Region " CreateChangedFieldsList "

        ''' <summary>
        ''' Shared accumulator: each Create*FieldsList call replaces it and AddParamsForBinding
        ''' appends to it, so those calls must not overlap on one instance.
        ''' </summary>
        Protected Property _paramsForChangedValues As MasterTablesUpdateResults
        Protected Sub UpdateForArray(PropertyInfo As System.Reflection.PropertyInfo)
            Throw New NotImplementedException("MasterCodeDAO.UpdateForArray")
        End Sub

        ''' <summary>
        ''' Compares the DTO with its Original snapshot and adds a parameter only for each differing
        ''' value. The dto argument is passed as Nothing and isNew as False, so inactive fields
        ''' produce no parameter here.
        ''' </summary>
        Public Overridable Function CreateChangedFieldsList(businessDTO As TDTO) As MasterTablesUpdateResults

            _paramsForChangedValues = New MasterTablesUpdateResults

            Dim comparer As New DTOUpdateComparer
            comparer.DifferentValueAction =
                Sub(existingValue As Object, newValue As Object, propAttrInf As PropsAndAttributesDTO, tempStack As List(Of String), diffList As List(Of DTOCompareResultItem))
                    AddToParamsForValues(Nothing, newValue, propAttrInf, tempStack, False)
                End Sub
            ' Starts with an empty path, so top-level properties are looked up by their bare
            ' names.
            comparer.CompareDTO(businessDTO.Original, businessDTO, New List(Of String))
            Return _paramsForChangedValues
        End Function
#End Region

        ''' <summary>
        ''' Produces an INSERT parameter for every attributed property, whether or not it changed,
        ''' with isNew True so inactive fields are included.
        ''' </summary>
        Public Overridable Function CreateNewFieldsList(businessDTO As TDTO) As MasterTablesUpdateResults
            Dim tempstack As New List(Of String)
            _paramsForChangedValues = New MasterTablesUpdateResults

            ' Reads the PR_INSTAL setting again, so a change in the configuration since SageConfig
            ' was assigned is seen; this requires SageConfig to be set.
            _PRInstalled = _sageConfig.GetBool("PR_INSTAL")
            Dim dtoIter = CreateDTOIterator()
            ' Do dtoOI
            dtoIter.ProcessProperty = Sub(propAttrInf, dto, tempObjectStack)
                                          Dim value = propAttrInf.PropInfo.GetValue(dto, Nothing)
                                          AddToParamsForValues(businessDTO, value, propAttrInf, tempObjectStack, True)
                                      End Sub
            ' Properties without a DTO field attribute are skipped and need no binding.
            dtoIter.ProcessPropertyNoAttr = Sub(propAttrInf, dto, tempObjectStack)
                                            End Sub

            ' List properties are not supported on this path and throw; array handling is routed
            ' through the overridable ProcessArrayException.
            dtoIter.ProcessList = Sub(propAttrInf, dto, tempObjectStack)
                                      Throw New NotImplementedException

                                  End Sub
            dtoIter.ProcessArray = Sub(propAttrInf, dto, tempObjectStack)
                                       ProcessArrayException()
                                   End Sub

            ' Resets the per-load table list, the same way PopulateDTO does before its walk.
            TablesWithRecordsFound.Clear()
            dtoIter.ProcessDTO(businessDTO, New List(Of String))


            Return _paramsForChangedValues

        End Function

        ''' <summary>
        ''' The base throws, so array properties are rejected unless a subclass overrides this.
        ''' </summary>
        Protected Overridable Sub ProcessArrayException()
            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Override point for a subclass that needs a specialised iterator; the populate path and
        ''' the insert path both obtain their walker here.
        ''' </summary>
        Protected Overridable Function CreateDTOIterator() As DTOIterator
            Return New DTOIterator
        End Function

#Region "Populate DTO"
        ''' <summary>
        ''' The reader must already be positioned on the row. Each attributed property is copied
        ''' through CopyFieldToDTO, and the tables that returned non-null data are appended to the
        ''' DTO's RecordsFound without clearing what is already there.
        ''' </summary>
        Public Sub PopulateDTO(masterTableDTO As TDTO, nullreader As NullMappingDataReader)
            Dim dtoIter = CreateDTOIterator()
            ' Do dtoOI
            dtoIter.ProcessProperty = Sub(propAttrInf, dto, tempObjectStack)
                                          CopyFieldToDTO(propAttrInf, dto, nullreader, tempObjectStack)
                                      End Sub
            dtoIter.ProcessPropertyNoAttr = Sub(propAttrInf, dto, tempObjectStack)
                                            End Sub

            dtoIter.ProcessList = Sub(propAttrInf, dto, tempObjectStack)
                                      Throw New NotImplementedException

                                  End Sub
            dtoIter.ProcessArray = Sub(propAttrInf, dto, tempObjectStack)
                                       ProcessArrayException()
                                   End Sub

            TablesWithRecordsFound.Clear()
            dtoIter.ProcessDTO(masterTableDTO, New List(Of String))
            masterTableDTO.RecordsFound.AddRange(TablesWithRecordsFound)
        End Sub

        Protected Overridable Sub CopyFieldToDTO(propAttrInf As PropsAndAttributesDTO, dto As Object, nullreader As NullMappingDataReader, tempObjectStack As List(Of String))
            Dim propInfo = propAttrInf.PropInfo

            ' Builds the dotted binding key; for example a stack of ["Address"] with property City
            ' gives "Address.City".
            Dim fullName = GetFullName(propInfo, tempObjectStack)
            Dim bindingItem = GetDTOToDBBindings.GetForProperty(fullName)

            If bindingItem IsNot Nothing Then
                With bindingItem
                    ' Copies from the database only when the mode is not exactly OneWayToSource
                    ' and carries neither the InActive nor the IsMissing flag.
                    If .Mode <> DTOBindingMode.OneWayToSource AndAlso
                       Not .Mode.HasFlag(DTOBindingMode.InActive) AndAlso
                       Not .Mode.HasFlag(DTOBindingMode.IsMissing) Then
                        Dim fieldName = .DBFieldName
                        Dim conversionBinder As Reflection.Binder = Nothing
                        ' With a conversion binder, the raw column value goes through
                        ' ConversionFunctionBinder during SetValue; this branch is outside the
                        ' Try, so its errors are not wrapped.
                        If bindingItem.ConversionBinder IsNot Nothing Then
                            conversionBinder = New ConversionFunctionBinder(bindingItem.ConversionBinder)
                            Dim value = nullreader.Item(fieldName)
                            propInfo.SetValue(dto, value, Reflection.BindingFlags.Default, conversionBinder, Nothing, Nothing)

                        Else
                            Try
                                ' Matches the exact property type, so a type not listed here, such
                                ' as Long, reaches Case Else and throws. Nullable numerics use the
                                ' same reader calls as their plain forms.
                                Select Case propInfo.PropertyType
                                    Case GetType(String)
                                        propInfo.SetValue(dto, nullreader.GetString(fieldName))
                                    Case GetType(Nullable(Of Date))
                                        propInfo.SetValue(dto, nullreader.GetNullableOfDate(fieldName))
                                    Case GetType(Nullable(Of Double))
                                        propInfo.SetValue(dto, nullreader.GetDouble(fieldName))
                                    Case GetType(Nullable(Of Integer))
                                        propInfo.SetValue(dto, nullreader.GetInteger(fieldName))
                                    Case GetType(Date)
                                        propInfo.SetValue(dto, nullreader.GetDate(fieldName))
                                    Case GetType(Double)
                                        propInfo.SetValue(dto, nullreader.GetDouble(fieldName))
                                    Case GetType(Integer)
                                        propInfo.SetValue(dto, nullreader.GetInteger(fieldName))
                                    Case GetType(Nullable(Of Boolean))
                                        propInfo.SetValue(dto, nullreader.GetBoolean(fieldName))
                                    Case Else
                                        Throw New Exception("Property of unknown type for MasterSQLGenerator.CopyFieldToDTO:" & propAttrInf.PropInfo.Name)
                                End Select
                            Catch ex1 As DataMappingException
                                ' A DataMappingException is rewrapped with a hint about database
                                ' version; any other failure, including the unknown-type exception
                                ' above, gets the generic message below.
                                Throw New Exception($"Error mapping the DTO property value for property {propInfo.Name} and field {fieldName}. Perhaps a database version mismatch?", ex1)
                            Catch ex As Exception
                                Throw New Exception($"Error setting the DTO property value for property {propInfo.Name} and field {fieldName}", ex)
                            End Try
                        End If

                        ' Then if the field had a value in the DB table update the flag that the table has records.
                        If nullreader.LastFieldNotNull AndAlso Not TablesWithRecordsFound.Contains(.DBTable) Then
                            TablesWithRecordsFound.Add(.DBTable)
                        End If
                    ' An inactive but present column still sets the property to the type default,
                    ' and its value is read only to record whether the table holds data.
                    ElseIf .Mode.HasFlag(DTOBindingMode.InActive) And Not .Mode.HasFlag(DTOBindingMode.IsMissing) Then
                        ' For INACTIVE fields set the field to the default value (for its type)
                        propInfo.SetValue(dto, DefaultValueForType(propInfo))
                        ' And read the value but ignore it!
                        Dim value = nullreader.Item(bindingItem.DBFieldName)
                        If nullreader.LastFieldNotNull AndAlso Not TablesWithRecordsFound.Contains(.DBTable) Then
                            TablesWithRecordsFound.Add(.DBTable)
                        End If
                    End If
                End With
            Else
                ' Whoops - a database field for which we have no property on the DTO.
                Throw New Exception("Database is returning a field for which there is no property: " & propAttrInf.PropInfo.Name)
            End If
        End Sub
        ''' <summary>
        ''' Defaults for inactive fields: "" for String, Nothing for the nullable types, 1 January
        ''' 1900 for Date and 0 for numbers; any other type throws.
        ''' </summary>
        Protected Overridable Function DefaultValueForType(propInf As Reflection.PropertyInfo) As Object
            Select Case propInf.PropertyType
                Case GetType(String)
                    Return ""
                Case GetType(Nullable(Of Date))
                    Return Nothing
                Case GetType(Nullable(Of Double))
                    Return Nothing
                Case GetType(Nullable(Of Integer))
                    Return Nothing
                Case GetType(Date)
                    ' Year 1900 matches SetNullableDateField, which turns any date in or before
                    ' 1900 into a database null.
                    Return New Date(1900, 1, 1)
                Case GetType(Double)
                    Return 0.0
                Case GetType(Integer)
                    Return 0
                Case Else
                    Throw New Exception("Property of unknown type for MasterSQLGenerator.CopyFieldToDTO:" & propInf.Name)
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Filled by CopyFieldToDTO and cleared by PopulateDTO and CreateNewFieldsList; it holds
        ''' only the tables from the latest load.
        ''' </summary>
        Public ReadOnly Property TablesWithRecordsFound As List(Of String)
            Get
                Return _TablesWithRecordsFound
            End Get
        End Property

#Region "Common Functions"
        ''' <summary>
        ''' Joins the enclosing object names with dots and appends the property name; an empty stack
        ''' gives just the property name.
        ''' </summary>
        Protected Overridable Function GetFullName(propInf As System.Reflection.PropertyInfo, tempObjStack As List(Of String)) As String
            Dim sb As New StringBuilder
            For Each objName In tempObjStack
                sb.Append(objName & ".")
            Next
            Return sb.ToString & propInf.Name
        End Function

        ''' <summary>
        ''' Writes the value to the primary binding and then to each secondary binding, so one
        ''' property can feed several columns or tables. A property with no binding throws
        ''' ArgumentException, with the full path as the parameter name.
        ''' </summary>
        Protected Overridable Sub AddToParamsForValues(dto As TDTO, newValue As Object, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), isNew As Boolean)
            Dim propInfo As System.Reflection.PropertyInfo = propAttrInf.PropInfo
            Dim fullName = GetFullName(propInfo, tempObjStack)
            Dim bindingItem = GetDTOToDBBindings.GetForProperty(fullName)
            If bindingItem IsNot Nothing Then
                AddParamsForBinding(dto, bindingItem, newValue, propAttrInf, isNew)
                For Each additionalBinding In bindingItem.SecondaryBindings
                    AddParamsForBinding(dto, additionalBinding, newValue, propAttrInf, isNew)
                Next
            Else
                Throw New ArgumentException("Binding information missing for changed field", fullName)
            End If
        End Sub

        ''' <summary>
        ''' Uses a string length of -1 when the property has no DTO field attribute.
        ''' </summary>
        Protected Overridable Sub AddParamsForBinding(dto As TDTO, binding As DTOBindingField, newValue As Object, propAttrInf As PropsAndAttributesDTO, isNew As Boolean)
            Dim strLen As Integer
            If propAttrInf.DTOFieldAttr Is Nothing Then
                strLen = -1 ' default string length in case the property doesn't define one
            Else
                strLen = propAttrInf.DTOFieldAttr.Length
            End If
            AddParamsForBinding(dto, binding, newValue, propAttrInf.PropInfo.PropertyType, propAttrInf.PropInfo.Name, strLen, isNew)

        End Sub

        ''' <summary>
        ''' Primary AddParamsForBinding function, used for both Update and Insert statements.
        ''' </summary>
        ''' <param name="dto"></param>
        ''' <param name="binding">The definition of the DB field, including flags which define behaviours for Insert and Update statements</param>
        ''' <param name="newValue">The new value for the dto field, which may vary from the original value</param>
        ''' <param name="propType">The type for the property which contains the current value, and stores any value loaded from the DTO</param>
        ''' <param name="propName">The property name on the DTO</param>
        ''' <param name="strLen">For string types, a value that specifies the expected length if defined, else -1</param>
        ''' <param name="isNew">Determines if this is being run for generating an Insert or Update statement.</param>
        Protected Overridable Sub AddParamsForBinding(dto As TDTO, binding As DTOBindingField, newValue As Object, propType As Type, propName As String, strLen As Integer, isNew As Boolean)
            ' The column name becomes both the SQL field name and the parameter name, with @ added
            ' later.
            Dim dbFieldname = binding.DBFieldName
            ' Only generate a parameter for a database field that is not marked as Missing
            ' For Active fields, we should always generate. For InActive fields, generate only for Update (not Insert). 
            If Not binding.Mode.HasFlag(DTOBindingMode.IsMissing) AndAlso
               Not (binding.Mode.HasFlag(DTOBindingMode.InActive) And Not isNew) Then  ' For active fields, generate all, if binding has correct flags
                Dim valueType = propType
                ' A conversion binder may change the value's type, and the parameter type then
                ' follows the converted value; if conversion gives Nothing, the property type is
                ' kept.
                If binding.ConversionBinder IsNot Nothing Then
                    newValue = binding.ConversionBinder.ConvertTo(newValue)
                    If newValue IsNot Nothing Then valueType = newValue.GetType
                End If
                ' Parameters are grouped by table, and the first field seen for a table creates
                ' its entry.
                If Not _paramsForChangedValues.ContainsKey(binding.DBTable) Then
                    _paramsForChangedValues.Add(binding.DBTable, New DBKeysParamsAndValues)
                End If


                Dim dbParam As New DBParamAndValueDTO(dbFieldname) With {
                    .DBType = GetDBTypeForPropInfo(valueType)
                    }
                Select Case valueType
                    Case GetType(String)
                        dbParam.Value = Global.Prilelia.DTO.Base.StringExtensions.GetValueOrDefault(CStr(newValue))
                        ' The length is carried on so the SQL generators can size the string
                        ' parameter.
                        dbParam.StringLength = strLen
                    Case GetType(Nullable(Of Date))
                        ' Dates in or before 1900, and missing dates, become SqlDateTime.Null
                        ' here.
                        dbParam.Value = SetNullableDateField(propName, DirectCast(newValue, Nullable(Of Date)))
                    Case GetType(Nullable(Of Double))
                        ' A nullable number with no value is stored as 0, not as a database null;
                        ' for example a Nothing Integer? becomes 0.
                        dbParam.Value = CType(newValue, Nullable(Of Double)).GetValueOrDefault(0)
                    Case GetType(Nullable(Of Integer))
                        dbParam.Value = CType(newValue, Nullable(Of Integer)).GetValueOrDefault(0)
                    Case GetType(Date)
                        dbParam.Value = newValue
                    Case GetType(Double)
                        dbParam.Value = newValue
                    Case GetType(Integer)
                        dbParam.Value = newValue
                    Case Else
                        Throw New Exception("Property of unknown type for MasterSQLGenerator" & propName)
                End Select

                ' Parameters keep the order in which properties are visited, and that order sets
                ' the column order in the generated INSERT and UPDATE.
                _paramsForChangedValues(binding.DBTable).UpdateParams.Add(dbParam)
            End If
        End Sub

        ''' <summary>
        ''' Examples: 1 January 1900 returns SqlDateTime.Null, 2 January 1901 is returned as is, and
        ''' a Nullable with no value returns SqlDateTime.Null.
        ''' </summary>
        Protected Overridable Function SetNullableDateField(propName As String, datVal As Nullable(Of Date)) As Object
            If (datVal.HasValue) Then
                If datVal.Value.Year > 1900 Then
                    Return datVal.GetValueOrDefault()
                End If
            End If
            Return SqlTypes.SqlDateTime.Null
        End Function

        ''' <summary>
        ''' Integers, nullable or not, are sent as Int64, and both date types as DbType.Date; any
        ''' other type throws.
        ''' </summary>
        Protected Function GetDBTypeForPropInfo(propType As Type) As System.Data.DbType
            Select Case propType
                Case GetType(String)
                    Return System.Data.DbType.String
                Case GetType(Nullable(Of Date))
                    Return System.Data.DbType.Date
                Case GetType(Nullable(Of Double))
                    Return System.Data.DbType.Double
                Case GetType(Nullable(Of Integer))
                    Return System.Data.DbType.Int64
                Case GetType(Date)
                    Return System.Data.DbType.Date
                Case GetType(Double)
                    Return System.Data.DbType.Double
                Case GetType(Integer)
                    Return System.Data.DbType.Int64
                Case Else
                    Throw New Exception("Property of unknown type for MasterSQLGenerator" & propType.Name)
            End Select

        End Function


        ''' <summary>
        ''' Hook for subclasses; the base never ignores a field, and no method in this class calls
        ''' it.
        ''' </summary>
        Protected Overridable Function IgnoreField(tableName As String, propertyName As String, dbField As String) As Boolean
            Return False
        End Function

#End Region

        Public Overridable Sub GenerateInsertSQL(tableName As String, paramsForChanges As MasterTablesUpdateResults)
            Dim sqlVarStr As New Text.StringBuilder
            Dim qryFields As New Text.StringBuilder
            If Not InsertDBParameters.ContainsKey(tableName) Then
                ' Spring.NET parameter builder bound to the Sage provider; each Create call adds
                ' one parameter to this builder.
                Dim dbpBuilder As New Spring.Data.Common.DbParametersBuilder(SageDBProvider)
                Dim tableParams As DBKeysParamsAndValues = paramsForChanges.Item(tableName)
                sqlVarStr.Append("insert into " & tableName & " (")
                qryFields.Append(" values (")
                For i As Integer = 0 To tableParams.UpdateParams.Count - 1

                    Dim fieldParam = tableParams.UpdateParams(i)
                    sqlVarStr.Append(fieldParam.FieldName)
                    qryFields.Append("@" & fieldParam.FieldName)

                    If i < (tableParams.UpdateParams.Count - 1) Then
                        sqlVarStr.Append(",")
                        qryFields.Append(",")
                    End If
                    Dim param = dbpBuilder.Create.Name(fieldParam.FieldName).Type(fieldParam.DBType).Value(fieldParam.Value)
                    ' Only strings with a positive declared length get a Size, so the -1 default
                    ' leaves the parameter unsized.
                    If fieldParam.DBType = System.Data.DbType.String AndAlso fieldParam.StringLength > 0 Then
                        param.Size(fieldParam.StringLength)
                    End If
                Next


                sqlVarStr.Append(")")
                qryFields.Append(")")

                ' Caches both the parameters and the SQL text under the table name for the
                ' lifetime of this instance.
                InsertDBParameters.Add(tableName, dbpBuilder.GetParameters)
                InsertSQLs.Add(tableName, sqlVarStr.ToString & qryFields.ToString)
            Else
                Dim dbParameters = InsertDBParameters.Item(tableName)
                For Each dbparam In paramsForChanges.Item(tableName).UpdateParams
                    ' Looks parameters up as "@" plus the field name, so later calls must carry
                    ' the same field names as the first call for that table.
                    dbParameters("@" & dbparam.FieldName).Value = dbparam.Value
                Next
            End If
        End Sub

        ''' <summary>
        ''' Empty hook for subclasses; the base adds nothing.
        ''' </summary>
        Protected Overridable Sub AddParamToSQLInsert(tableName As String, dbParamAndValueDTO As DBParamAndValueDTO)

        End Sub

        ''' <summary>
        ''' Keyed by table name, filled on the first GenerateInsertSQL for each table and never
        ''' cleared here.
        ''' </summary>
        Public ReadOnly InsertDBParameters As New Dictionary(Of String, Spring.Data.Common.IDbParameters)
        Public ReadOnly InsertSQLs As New Dictionary(Of String, String)

        ''' <summary>
        ''' Holds the statement from the most recent GenerateUpdateSQL and is overwritten on each
        ''' call.
        ''' </summary>
        Protected Property _UpdateSQL As String
        Protected _UpdateDBParameterBuilder As Spring.Data.Common.IDbParametersBuilder
        Public Function GetUpdateSQL() As String
            Return _UpdateSQL
        End Function
        Public Function GetUpdateDBParameterBuilder() As Spring.Data.Common.IDbParametersBuilder
            Return _UpdateDBParameterBuilder
        End Function
        ''' <summary>
        ''' The parameter masterTableDTO is required, so that the GenerateUpdateSQL can 
        ''' be overridden to evaluate the masterTableDTO. For example, the Information table needs to know 
        ''' the first character of the PayInfoKeyCode. This technique is to avoid duplicating the WHERE clause
        ''' in two places (i.e. populate and update).
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="masterTableDTO"></param>
        ''' <param name="paramsForChanges"></param>
        Public Overridable Sub GenerateUpdateSQL(tableName As String, masterTableDTO As TDTO, paramsForChanges As MasterTablesUpdateResults)
            Dim sqlVarStr As New Text.StringBuilder
            Dim tableParams As DBKeysParamsAndValues = paramsForChanges.Item(tableName)
            ' A fresh builder for each call, so parameters from one table never leak into the
            ' next; GetUpdateDBParameterBuilder returns this builder.
            Me._UpdateDBParameterBuilder = New Spring.Data.Common.DbParametersBuilder(Me.SageDBProvider)
            sqlVarStr.Append("Update " + tableName + " ")
            For i As Integer = 0 To tableParams.UpdateParams.Count - 1
                Dim fieldParam = tableParams.UpdateParams.Item(i)
                If i = 0 Then
                    sqlVarStr.Append(" set ")
                End If
                ' Produces, for example, "Update T  set  A = @A, B = @B" for fields A and B.
                sqlVarStr.Append(String.Format(" {0} = @{0}", fieldParam.FieldName))
                If i < (tableParams.UpdateParams.Count - 1) Then 'Do not append a comma after the last item.
                    sqlVarStr.Append(",")
                End If
                Dim param = Me._UpdateDBParameterBuilder.Create.Name(fieldParam.FieldName).Type(fieldParam.DBType).Value(fieldParam.Value)
                If fieldParam.DBType = System.Data.DbType.String Then
                    param.Size(fieldParam.StringLength)
                End If
            Next
            Me._UpdateSQL = sqlVarStr.ToString

            'Get the where condition separately.
            Dim whereClause As String = UpdateWhereCondition(tableName, masterTableDTO, paramsForChanges)

            ' A blank WHERE clause throws, so no UPDATE without a condition is ever returned.
            If String.IsNullOrWhiteSpace(whereClause) Then
                Throw New Exception("No where condition added for update statement for " & tableName)
            End If

            Me._UpdateSQL = Me._UpdateSQL & " " & whereClause
        End Sub

        ''' <summary>
        ''' Subclasses return the full WHERE clause for the table and may inspect the DTO to build
        ''' it.
        ''' </summary>
        Protected MustOverride Function UpdateWhereCondition(tableName As String, masterTableDTO As TDTO, paramsForChanges As MasterTablesUpdateResults) As String

        ''' <summary>
        ''' Binds the IsSaved, UpdateStatus and ValidationFailureReason properties as IsMissing, so
        ''' the iterators find a binding but neither read nor write them. For example, tableName
        ''' "Address" gives "Address.IsSaved", and an empty name gives "IsSaved".
        ''' </summary>
        Protected Sub ExcludeSaveStatusFields(bindings As DTOToDBBindings, Optional tableName As String = "")
            Dim dotOrNot = If(String.IsNullOrWhiteSpace(tableName), "", ".")
            bindings.Add(New DTOBinding(tableName + dotOrNot + "IsSaved", "", DTOBindingMode.IsMissing))
            bindings.Add(New DTOBinding(tableName + dotOrNot + "UpdateStatus", "", DTOBindingMode.IsMissing))
            bindings.Add(New DTOBinding(tableName + dotOrNot + "ValidationFailureReason", "", DTOBindingMode.IsMissing))
        End Sub
    End Class

End Namespace
