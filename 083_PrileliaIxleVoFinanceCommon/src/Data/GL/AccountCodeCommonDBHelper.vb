' Maps account-code DTO properties onto nominal master table columns for any DTO derived from
' AccountCodeCommonDTO, building on the shared financial mappings in BaseFinancialDBHelper. Y/N
' flags become booleans, archive period goes through a private converter, and list-valued movement
' properties are bound read-only. When a code is created, the parameters the base produces are
' extended with zeroed balance and period columns for the table named by MasterTableName.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL
    Public MustInherit Class AccountCodeCommonDBHelper(Of T As {AccountCodeCommonDTO, New})
        Inherits BaseFinancialDBHelper(Of T)

        ''' <summary>
        ''' Starts from the base list (code, alpha code, analysis fields, comments, currency,
        ''' description and the Y/N suspended status) and appends account-specific columns. The base
        ''' CreateDTOToDBBindings files the combined list under MasterTableName.
        ''' </summary>
        Protected Overrides Function CreateBaseTableMappings() As DTOToDBBindings
            Dim nlMastMap As DTOToDBBindings = MyBase.CreateBaseTableMappings()
            nlMastMap.Add("AccountType", "kind")
            nlMastMap.Add("CreditDebitInd", "credit_debit_ind")
            nlMastMap.Add("DirectPosting", "direct_posting")
            nlMastMap.Add("Memo", "memo")
            ' Revalue and SummaryPosting are stored as Y/N text and surface as booleans through
            ' ConvertYNToBoolean.
            nlMastMap.Add(New DTOBinding("Revalue", "revalue", New ConvertYNToBoolean()))
            nlMastMap.Add("SecurityCategory", "line_number")
            nlMastMap.Add(New DTOBinding("SummaryPosting", "summary_posting", New ConvertYNToBoolean()))
            nlMastMap.Add(New DTOBinding("ArchivePeriod", "archive_period", New ConvertArchivePeriod()))
            nlMastMap.Add("CurrentBalance", "current_balance")

            ' Adjustments - this property is a list of 2 types and we therefore treat this collection as a read-only property.
            nlMastMap.Add(New DTOBinding("Adjustments", String.Empty, DTOBindingMode.ReadOnly))
            ' Like Adjustments, the previous-year movement lists are bound read-only with an empty
            ' column name, so no column is tied to them.
            nlMastMap.Add(New DTOBinding("PreviousYearMovement", String.Empty, DTOBindingMode.ReadOnly))
            nlMastMap.Add(New DTOBinding("PreviousYearMovementRep", String.Empty, DTOBindingMode.ReadOnly))

            ExcludeSaveStatusFields(nlMastMap, "")

            Return nlMastMap
        End Function

        ''' <summary>
        ''' Stores archive period as a number in which zero means unset. One direction turns 0 into
        ''' Nothing and 3.0 into "3"; the other turns Nothing back into 0.0 and "3" into 3.0.
        ''' </summary>
        Private Class ConvertArchivePeriod
            Inherits ConversionBinder

            Public Overrides Function ConvertFrom(value As Object) As Object
                If CDbl(value) = 0 Then Return Nothing

                Return CStr(value)
            End Function

            Public Overrides Function ConvertTo(value As Object) As Object
                If value Is Nothing Then Return CDbl(0)

                Return CDbl(value)
            End Function
        End Class

        ''' <summary>
        ''' Adds zero-valued double parameters for the balance and movement columns of a new account
        ''' on top of the base parameters: 18 periods times 5 column families, plus 7 single
        ''' balances, gives 97.
        ''' </summary>
        Public Overrides Function CreateNewFieldsList(accountDTO As T) As MasterTablesUpdateResults
            Dim p = MyBase.CreateNewFieldsList(accountDTO)

            For i = 1 To 18
                ' D2 pads the period number, so i = 3 yields period_actual03 and i = 18 yields
                ' period_actual18.
                p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("period_actual" & i.ToString("D2")) With {.Value = 0, .DBType = DbType.Double})
                p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("futr_year_moveme" & i.ToString("D2")) With {.Value = 0, .DBType = DbType.Double})
                p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("period_actual_re" & i.ToString("D2")) With {.Value = 0, .DBType = DbType.Double})
                p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("futr_year_rep" & i.ToString("D2")) With {.Value = 0, .DBType = DbType.Double})
                p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("prev_year_rep" & i.ToString("D2")) With {.Value = 0, .DBType = DbType.Double})
            Next

            p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("opening_year_bal") With {.Value = 0, .DBType = DbType.Double})
            p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("prev_year_open_bal") With {.Value = 0, .DBType = DbType.Double})
            p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("prev_year_adj") With {.Value = 0, .DBType = DbType.Double})
            p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("open_year_bal_rep") With {.Value = 0, .DBType = DbType.Double})
            p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("current_bal_rep") With {.Value = 0, .DBType = DbType.Double})
            p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("prev_year_open_rep") With {.Value = 0, .DBType = DbType.Double})
            p(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("prev_adj_rep") With {.Value = 0, .DBType = DbType.Double})

            Return p
        End Function

        Protected Overrides Sub AddParamsForBinding(dto As T, binding As DTOBindingField, newValue As Object, propAttrInf As PropsAndAttributesDTO, isNew As Boolean)
            ' To make sure that this passes through to all tables that inherit from this
            MyBase.AddParamsForBinding(dto, binding, newValue, propAttrInf, isNew)
        End Sub
    End Class
End Namespace
