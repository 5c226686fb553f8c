Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL
    ''' <summary>
    ''' Maps a GL code record to its root table. Subclasses name the table and the code, description
    ''' and status columns, and the base mappings follow those names.
    ''' </summary>
    Public MustInherit Class BaseFinancialDBHelper(Of T As BaseFinancialCodeDTO)
        Inherits MasterDBHelper(Of T)

        ''' <summary>
        ''' The column within the root table which stores the code
        ''' </summary>
        ''' <value>Should not return an alias</value>
        Protected MustOverride ReadOnly Property CodeColumnName As String

        ''' <summary>
        ''' The name of the root table being used to store the data.
        ''' </summary>
        ''' <value>Should not return an alias</value>
        Protected MustOverride ReadOnly Property MasterTableName As String

        Protected Overrides Sub CopyFieldToDTO(propAttrInf As PropsAndAttributesDTO, dto As Object, nullreader As NullMappingDataReader, tempObjectStack As List(Of String))
            MyBase.CopyFieldToDTO(propAttrInf, dto, nullreader, tempObjectStack)

            ' Trailing elements are only filled in when the Code property is copied. The row must
            ' then include element2 to element4, which go into slots 0 to 2.
            If propAttrInf.PropInfo.Name = "Code" Then
                ' Populate trailing elements
                Dim app = CType(dto, BaseFinancialCodeDTO)
                app.TrailingElements(0) = nullreader.GetString("element2")
                app.TrailingElements(1) = nullreader.GetString("element3")
                app.TrailingElements(2) = nullreader.GetString("element4")
            End If
        End Sub

        ''' <summary>
        ''' Returns the base mappings which can be used by the extended GL tables to build additional mappings
        ''' from.
        ''' </summary>
        Protected Overridable Function CreateBaseTableMappings() As DTOToDBBindings
            ' Code, Description and Suspended use overridable column names, so a subclass can
            ' redirect them without redeclaring the mappings.
            Dim mappings As New DTOToDBBindings From {
                {"Code", CodeColumnName},
                {"AlphaCode", "alpha_code"},
                {"Analysis1", "analysis1"},
                {"Analysis2", "analysis2"},
                {"Analysis3", "analysis3"},
                {"Comments", "comments"},
                {"CurrencyCode", "currency_code"},
                {"Description", DescriptionColumnName}
                }

            mappings.Add(New DTOBinding("Suspended", StatusColumnName, New ConvertYNToBoolean()))

            Return mappings
        End Function

        Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
            Dim dbbindings = New DTOToDBBindings()
            ' All mappings, including those a subclass adds in CreateBaseTableMappings, are
            ' grouped under the single MasterTableName.
            dbbindings.AddForGroup(MasterTableName, CreateBaseTableMappings())

            Return dbbindings
        End Function

        Protected Overrides Function UpdateWhereCondition(tableName As String, masterTableDTO As T, paramsForChanges As MasterTablesUpdateResults) As String
            ' Quotes are doubled so the code stays one SQL literal. For example, O'Neil gives
            ' where account_code = 'O''Neil'. A null code matches ''. tableName is ignored, so
            ' every table gets the same condition.
            Return "where " & CodeColumnName & " = '" & If(masterTableDTO.Code, String.Empty).Replace("'", "''") & "'"
        End Function

        ''' <summary>
        ''' The name of the status column is used as the "suspended" column for Account, Cost and Department
        ''' and as the detail summary posting for activity. In either case it is a Y/N once retrieved
        ''' from the database.
        ''' </summary>
        ''' <value>The name of the status column</value>
        Protected Overridable ReadOnly Property StatusColumnName As String = "status"

        ''' <summary>
        ''' The name of the Description column.
        ''' </summary>
        ''' <value>Should not return an alias</value>
        Protected Overridable ReadOnly Property DescriptionColumnName As String = "description"
    End Class
End Namespace
