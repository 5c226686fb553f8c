' Builds an aged debtors or creditors report. Extract gets outstanding items through the abstract
' GetAccountInvoices and attaches any dispute record to each. It can reduce each unallocated
' amount by the allocations found for the retrospective date, then places the amount into one
' aging bucket. Subclasses supply the table names, the allocation date condition and the invoice
' query, and the protected helpers here run the shared SQL for allocation sums, dispute lookup and
' the account range. AccountInvoicesSql and AccountRange belong together, because the first adds
' the @startAccount and @endAccount placeholders that only the second fills.
Imports Data = System.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors
Imports Prilelia.DTO.Base.Core
Imports Prilelia.API.Framework.Caching
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Types.Interfaces.MetaData
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Types.Enums
Imports Prilelia.IxleVo.Common

Public MustInherit Class BaseDAO(Of TChild As {New, BaseCreditorsDebtorsDTO}, TList As BusinessListBase(Of TChild), T As {New, AgedCreditorsDebtorsMainBaseDTO(Of TChild, TList)})
  Inherits Prilelia.IxleVo.Common.Data.SageBaseDAO
  Implements IAgedDebtorsDAO(Of TChild, TList, T)

#Region " Properties"
  ''' <summary>
  ''' Supplies today's date when Extract gets no retrospective date, so it must be set before such a
  ''' call or Extract fails when it reads it.
  ''' </summary>
  Public Property TodaysDate As ITodaysDate
#End Region

#Region " Methods"

  ''' <summary>
  ''' TableName is read by the allocation sums, ItemTable and AccountTable are joined by
  ''' AccountInvoicesSql, and DisputeTable is searched by PopulateDispute.
  ''' </summary>
  Protected MustOverride ReadOnly Property TableName As String
  Protected MustOverride ReadOnly Property AccountTable As String
  Protected MustOverride ReadOnly Property ItemTable As String
  Protected MustOverride ReadOnly Property DisputeTable As String

  Protected MustOverride Function GetAllocatedAgainstCash(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
  Protected MustOverride Function GetAllocatedAgainstInvoice(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
  Protected MustOverride Function AllocationDateCondition() As String

  ''' <summary>
  ''' Get account invoices for the parameters.
  ''' </summary>
  ''' <param name="parameters">Parameters</param>
  ''' <returns>Account invoices.</returns>
  Protected MustOverride Function GetAccountInvoices(parameters As AgedDebtorsParameters) As IEnumerable(Of TChild)

  Protected MustOverride Function SqlForAccountInvoices(parameters As AgedDebtorsParameters) As String

  ''' <summary>
  ''' Expects PeriodDates to hold at least four entries, read by index 0 to 3. An entry equal to
  ''' Date.MinValue counts as unset.
  ''' </summary>
  Public Function Extract(parameters As AgedDebtorsParameters) As T Implements IAgedDebtorsDAO(Of TChild, TList, T).Extract
    Dim result As New T

    ' populate period dates
    result.PeriodDate1 = GetDateValue(parameters.PeriodDates(0))
    result.PeriodDate2 = GetDateValue(parameters.PeriodDates(1))
    result.PeriodDate3 = GetDateValue(parameters.PeriodDates(2))
    result.PeriodDate4 = GetDateValue(parameters.PeriodDates(3))
    ' This is copied before the default below is applied, so the result keeps the caller's value,
    ' which may be empty.
    result.RetrospectiveDate = parameters.RetrospectiveDate

    ' populate invoices
    For Each invoice In GetAccountInvoices(parameters)
      result.AgedItemList.Add(invoice)
    Next

    ' if no retrospective date is given use today's date 
    ' do not use active date as aged debtors/creditors need the time stamp
    If Not parameters.RetrospectiveDate.HasValue Then
      ' This changes the caller's parameters object, and the time part is dropped so that later
      ' comparisons work by day.
      parameters.RetrospectiveDate = TodaysDate.FullDate.Date
    End If

    ' not allocated amount for an era.
    For Each item In result.AgedItemList
      PopulateDispute(item)
      ' Starts from the mapped unallocated amount; .Value assumes the mapper filled it.
      Dim amount As Double = item.UnallocatedAmount.Value

      ' look for invoices that have not been allocated before the retrospective date.
      If parameters.UseRetrospectiveDate Then
        amount -= GetAllocatedAgainstCash(item.AccountCode, item.ItemNumber, parameters.RetrospectiveDate.Value)
        amount -= GetAllocatedAgainstInvoice(item.AccountCode, item.ItemNumber, parameters.RetrospectiveDate.Value)
      End If
      item.UnallocatedAmount = amount
      Dim period As String = String.Empty

      ' In the debtors layout, items aged on or before period 4's date go to Older. Other items
      ' are matched by calendar month, scanning period 4 down to 1, skipping unset periods and
      ' taking the first whose month equals the aged month. For example, an item aged 10 Mar, with
      ' period 1 at 31 Mar and no other March period, gets AgedPeriodedAmount1 and "Period 1".
      If Not parameters.ReverseOrderDate Then
        ' debtors - older at end of list
        If item.AgedDate <= parameters.PeriodDates(3) Then

          item.LaterOrOlderAmount = amount
          period = "Older"

        Else

          Dim periodIndex As Integer
          For periodIndex = 3 To 0 Step -1
            If GetDateValue(parameters.PeriodDates(periodIndex)).HasValue Then
              If item.AgedDate.Value.Month = parameters.PeriodDates(periodIndex).Month Then
                Select Case periodIndex
                  Case 0 : item.AgedPeriodedAmount1 = amount
                  Case 1 : item.AgedPeriodedAmount2 = amount
                  Case 2 : item.AgedPeriodedAmount3 = amount
                  Case 3 : item.AgedPeriodedAmount4 = amount
                End Select
                period = "Period " + (periodIndex + 1).ToString
                Exit For
              End If
            End If
          Next

          ' The loop ends at -1 when no period month matched.
          If periodIndex < 0 Then
            ' Reached only when no period month matched and the loop left periodIndex at -1. Up to
            ' the retrospective date the amount is current and is stored as text with two
            ' decimals; after it, the amount is future.
            If item.AgedDate <= parameters.RetrospectiveDate.Value Then
              item.CurrentPeriod = String.Format("{0:N2}", amount)
              period = "Current"
            Else
              item.PastOrFutureAmount = amount
              period = "Future"
            End If
          End If

        End If
      Else
        ' creditors - older at start of list
        If item.AgedDate >= parameters.PeriodDates(3) Then

          ' In the creditors layout, items aged on or after period 4's date are past.
          item.PastOrFutureAmount = amount
          period = "Past"

        Else

          Dim periodIndex As Integer
          ' Scans index 3 down to 1 and puts the item in period index+1 once its date is on or
          ' after the previous entry's date. With dates 1 Jan, 1 Feb, 1 Mar and 1 Apr, an item
          ' dated 15 Feb fails 1 Mar at index 3 and passes 1 Feb at index 2, so it gets
          ' AgedPeriodedAmount3 and "Period 3".
          For periodIndex = 3 To 1 Step -1
            If GetDateValue(parameters.PeriodDates(periodIndex)).HasValue Then
              If item.AgedDate >= parameters.PeriodDates(periodIndex - 1) Then
                Select Case periodIndex
                  Case 0 : item.AgedPeriodedAmount1 = amount
                  Case 1 : item.AgedPeriodedAmount2 = amount
                  Case 2 : item.AgedPeriodedAmount3 = amount
                  Case 3 : item.AgedPeriodedAmount4 = amount
                End Select
                period = "Period " + (periodIndex + 1).ToString
                Exit For
              End If
            End If
          Next

          ' The loop finishes at 0 only when no Exit For ran. The item is then current up to the
          ' retrospective date and past after it.
          If periodIndex = 0 Then
            If item.AgedDate <= parameters.RetrospectiveDate.Value Then
              item.CurrentPeriod = String.Format("{0:N2}", amount)
              period = "Current"
            Else
              item.PastOrFutureAmount = amount
              period = "Past"
            End If
          End If
        End If

      End If
      ' add in period number
      item.PeriodNumber = period
    Next
    Return result
  End Function

  ''' <summary>
  ''' Turns Date.MinValue into Nothing so unset period dates stay empty, and drops the time part of
  ''' any other date.
  ''' </summary>
  Private Function GetDateValue(value As Date) As Date?
    If Date.MinValue = value Then Return Nothing
    Return value.Date
  End Function

  Protected Function InternalGetAllocatedAgainstInvoice(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Return InternalGetInvoiceAmount(SqlForAllocatedAgainstInvoice(), account, itemNumber, allocatedDateBefore)
  End Function

  Protected Function InternalGetAllocatedAgainstInvoiceJournal(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Return InternalGetInvoiceAmount(SqlForAllocatedAgainstInvoiceJournal(), account, itemNumber, allocatedDateBefore)
  End Function

  ''' <summary>
  ''' Serves both the invoice sum and the journal sum. It binds the customer (size 8), the item
  ''' (size 10) and the date without its time, then returns the scalar sum. A DBNull result, which
  ''' SUM gives when no rows match, is read as 0.
  ''' </summary>
  Private Function InternalGetInvoiceAmount(sql As String, account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Dim builder = CreateDbParametersBuilder()
    With builder
      .Create().Name("customer").Type(Data.DbType.String).Size(8).Value(account)
      .Create().Name("transactionItem").Type(Data.DbType.String).Size(10).Value(itemNumber)
      .Create().Name("allocatedDate").Type(Data.DbType.Date).Value(allocatedDateBefore.Date)
    End With

    Dim count = AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())
    If count Is DBNull.Value Then count = 0
    Return CDbl(count)
  End Function

  Protected Overridable Function SqlForAllocatedAgainstInvoice() As String
    ' Sums only allocation rows whose batch item number does not begin with PJ. The journal query
    ' below takes only the rows that do, so the two never count the same row.
    Return $"Select sum(allocated_amount) from {TableName} where substring(batch_item_no,1,2) !='PJ' and customer=@customer and transaction_item=@transactionItem and {AllocationDateCondition()} "
  End Function
  Protected Overridable Function SqlForAllocatedAgainstInvoiceJournal() As String
    Return $"Select sum(allocated_amount) from {TableName} where substring(batch_item_no,1,2) ='PJ' and customer=@customer and transaction_item=@transactionItem and {AllocationDateCondition()}"
  End Function

  ''' <summary>
  ''' Binds the same parameters as the invoice sums, but its query matches the item number against
  ''' batch_item_no instead of transaction_item. A DBNull sum gives 0.0.
  ''' </summary>
  Protected Function InternalGetAllocatedAgainstCash(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Dim sql = SqlForAllocatedAgainstCash()

    Dim builder = CreateDbParametersBuilder()
    With builder
      .Create().Name("customer").Type(Data.DbType.String).Size(8).Value(account)
      .Create().Name("transactionItem").Type(Data.DbType.String).Size(10).Value(itemNumber)
      .Create().Name("allocatedDate").Type(Data.DbType.Date).Value(allocatedDateBefore.Date)
    End With

    Dim count = AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())

    If count Is DBNull.Value Then Return 0.0
    Return Convert.ToDouble(count)
  End Function

  Protected Overridable Function SqlForAllocatedAgainstCash() As String
    Return $"select sum(allocated_amount) from {TableName} where customer=@customer and batch_item_no=@transactionItem and {AllocationDateCondition()}"
  End Function

  ''' <summary>
  ''' Builds the key from the account code, right-padded with spaces to 8 characters, followed by
  ''' the item number. For example, AB1 and 123 give "AB1     123". Only the first matching row is
  ''' used, and its five comment fields are joined with no separator. With no match, the DTO is left
  ''' unchanged.
  ''' </summary>
  Protected Overridable Sub PopulateDispute(dto As BaseCreditorsDebtorsDTO)
    Dim sql = "Select * from " + DisputeTable + " where open_item_key=@itemKey"
    Dim builder = CreateDbParametersBuilder()
    Dim key As String = dto.AccountCode.PadRight(8, " "c)
    key += dto.ItemNumber

    builder.Create().Name("itemKey").Type(Data.DbType.String).Size(18).Value(key)

    Dim disputes = AdoTemplate.QueryWithRowMapper(Of DisputeDto)(CommandType.Text, sql, New DisputeMapper(), builder.GetParameters())
    If disputes IsNot Nothing AndAlso disputes.Count > 0 Then
      With disputes(0)
        dto.DisputeCode = .Code
        dto.DisputeNotes = .Comments1 + .Comments2 + .Comments3 + .Comments4 + .Comments5
      End With
    End If
  End Sub

  ''' <summary>
  ''' The account's items still outstanding, with the account's details, within the account range
  ''' of the parameters (a blank bound leaves that side open), in account and item order.
  ''' </summary>
  Protected Function AccountInvoicesSql(accountColumn As String, itemColumn As String, parameters As AgedDebtorsParameters) As String
    Dim sql = $"select a.*, i.* from {ItemTable} i join {AccountTable} a on a.{accountColumn} = i.{accountColumn} where i.unall_amount <> 0"
    If Not String.IsNullOrWhiteSpace(parameters.StartAccount) Then sql &= $" and i.{accountColumn} >= @startAccount"
    If Not String.IsNullOrWhiteSpace(parameters.EndAccount) Then sql &= $" and i.{accountColumn} <= @endAccount"
    Return sql & $" order by i.{accountColumn}, i.{itemColumn}"
  End Function

  Protected Function AccountRange(parameters As AgedDebtorsParameters) As Spring.Data.Common.IDbParameters
    Dim builder = CreateDbParametersBuilder()
    ' Each bound is added only when it is non-blank, which is the same test AccountInvoicesSql
    ' uses, so the placeholders and the parameters always match.
    If Not String.IsNullOrWhiteSpace(parameters.StartAccount) Then builder.Create().Name("startAccount").Type(Data.DbType.String).Value(parameters.StartAccount)
    If Not String.IsNullOrWhiteSpace(parameters.EndAccount) Then builder.Create().Name("endAccount").Type(Data.DbType.String).Value(parameters.EndAccount)
    Return builder.GetParameters()
  End Function

  Public Sub New(moduleName As SageModules)
    MyBase.New(moduleName)

  End Sub

#End Region

End Class
