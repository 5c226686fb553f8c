' Binds cost centre DTOs to the nlcostm table by filling in the column names that the shared
' financial helper leaves to subclasses: cost_code, long_description and suspense_flag. A short
' description and a Y/N create flag are appended to the base mappings.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Data

Namespace Data.GL
    Public Class CostCentreDBHelper
        Inherits BaseFinancialDBHelper(Of CostCentreDTO)

        Protected Overrides ReadOnly Property MasterTableName As String
            Get
                Return FullTableName("nlcostm")
            End Get
        End Property

        Protected Overrides Function CreateBaseTableMappings() As DTOToDBBindings
            Dim base = MyBase.CreateBaseTableMappings()

            base.Add("ShortDescription", "short_description") 'VARCHAR(10),
            base.Add(New DTOBinding("AllowCreate", "create_flag", New ConvertYNToBoolean()))
            ExcludeSaveStatusFields(base)
            Return base
        End Function

        Protected Overrides ReadOnly Property DescriptionColumnName As String
            Get
                Return "long_description" '    VARCHAR(30),
            End Get
        End Property

        ''' <summary>
        ''' The base maps Suspended onto this column through the Y/N converter, so cost centres read
        ''' suspense_flag in place of status.
        ''' </summary>
        Protected Overrides ReadOnly Property StatusColumnName As String
            Get
                Return "suspense_flag" '  CHAR(1),
            End Get
        End Property

        Protected Overrides ReadOnly Property CodeColumnName As String
            Get
                Return "cost_code" ' VARCHAR(16),
            End Get
        End Property

    End Class
End Namespace
