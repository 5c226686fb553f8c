' Drives a purchase-order receipts worksheet. It loads receipt batches from the sheet, validates
' and saves them through the base class and the injected IPOReceiptsAPI, and writes saved
' transaction numbers back to their source rows. In fast entry mode, OnFastEntry binds the active
' worksheet so that its Change event reaches ActSheetChange. That handler fetches an order through
' ValidateOrder and fills the supplier and line columns, depending on which cell changed and on
' the LoadOrderOnEntry option. The _checkForChanges and _changeSinceLoad flags are shared by these
' handlers, and ValidateBatch and SaveBatch reset _overReceiptAction at the start of each run.
Option Explicit On
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.IxleVo.Distribution.Types
Imports System.Windows.Forms
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces

Public Class Excelerator
    Inherits IxleVo.TransactionsExceleratorBase

    ''' <summary>
    ''' Holds the answer to the over-receipt question for the current run, so that after Accept All
    ''' (or a decline during validation) the user is not asked again.
    ''' </summary>
    Dim _overReceiptAction As OverLimitOptions

    ''' <summary>
    ''' ContinueAsking shows the prompt each time, AcceptAll answers True without a prompt, and
    ''' DeclineAll answers False without a prompt.
    ''' </summary>
    Private Enum OverLimitOptions
        ContinueAsking
        AcceptAll
        DeclineAll
    End Enum

    ''' <summary>
    ''' Stays Nothing until OnFastEntry assigns the active sheet, and only then does its Change
    ''' event reach ActSheetChange.
    ''' </summary>
    Private WithEvents _actSheet As Microsoft.Office.Interop.Excel.Worksheet
    Private _fastEntryMode As Boolean
    ''' <summary>
    ''' Turned off while PopulateWithPODetails writes cells, so that those writes are not handled
    ''' again as user edits by ActSheetChange.
    ''' </summary>
    Private _checkForChanges As Boolean
    ''' <summary>
    ''' Set when the user edits a cell away from the PO number while an order is loaded, and cleared
    ''' after each load, so that reloading over edits asks for confirmation first.
    ''' </summary>
    Private _changeSinceLoad As Boolean
    Private _isValidationMode As Boolean
    Private _porexOptions As PORConfig = Nothing

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "POReceiptsExcelerator"
        End Get
    End Property


    Private WithEvents _poReceiptsAPI As IPOReceiptsAPI
    ''' <summary>
    ''' The setter also marks the API as used by this program when it implements the licensing
    ''' interface; plain assignment to the field skips that step.
    ''' </summary>
    Public Property POReceiptsAPI As IPOReceiptsAPI
        Get
            Return _poReceiptsAPI
        End Get
        Set(value As IPOReceiptsAPI)
            _poReceiptsAPI = value
            Dim licence = TryCast(value, API.Types.Interfaces.ILicencingAPI)
            If licence IsNot Nothing Then
                licence.IsExcelerator = True
            End If
        End Set
    End Property

    Protected Overrides Property BusinessDTO As DTO.Base.Core.IMainBusinessObject

    ''' <summary>
    ''' Validation mode with AcceptAll means no over-receipt question is shown during validation.
    ''' </summary>
    Public Overrides Function ValidateBatch() As List(Of ErrorMessageDTO)
        _isValidationMode = True
        _overReceiptAction = OverLimitOptions.AcceptAll


        Me.ShowProgress("Validating data")
        Try
            ' BlankCarriesForward is read again on every run, so a change to the option takes
            ' effect on the next validate or save.
            Me.SpreadsheetIOAPI.BlankCarriesForward = Me.OptionsConfigurationProvider.GetBooleanValue("BlankCarriesForward")
            Return MyBase.ValidateBatch

        Finally
            ' Runs in Finally, so the progress display closes even when the base validation
            ' throws.
            Me.HideProgress()
        End Try

    End Function

    Public Overrides Function SaveBatch() As Prilelia.DTO.Base.Core.IMainBusinessObject
        _isValidationMode = False
        ' Saving asks about each over-receipt line until the user chooses Accept All.
        _overReceiptAction = OverLimitOptions.ContinueAsking
        Me.SpreadsheetIOAPI.BlankCarriesForward = Me.OptionsConfigurationProvider.GetBooleanValue("BlankCarriesForward")
        Return MyBase.SaveBatch
    End Function

    Protected Overrides Function GetReference(dto As DTO.Base.Core.IMainBusinessObject) As String
        ' Uses the first batch's transaction number as the reference, so at least one batch must
        ' be present.
        Dim poDTO As POReceiptBaseDTO = dto
        Return poDTO.POReceiptBatchList(0).TransactionNo
    End Function

    Protected Overrides Function SavedMessage(result As DTO.Base.Core.IMainBusinessObject) As String
            Dim batchDTO As POReceiptBaseDTO = result

            ' A single batch is named by its number; any other count, including zero, gives a
            ' count such as "3 receipt batches saved".
            If batchDTO.POReceiptBatchList.Count = 1 Then
                Return "Receipt batch " + batchDTO.POReceiptBatchList(0).TransactionNo + " saved"
            Else
                Return batchDTO.POReceiptBatchList.Count.ToString & " receipt batches saved"
            End If

    End Function

    Protected Overrides Sub UpdateSheetAfterSave(batchDTO As DTO.Base.Core.IMainBusinessObject)
        Dim poDTO As POReceiptBaseDTO = batchDTO

        ' SourceID holds the sheet row each batch was read from, so every assigned transaction
        ' number lands back on its own row.
        For Each batch As POReceiptBatchDTO In poDTO.POReceiptBatchList
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptBatchDTO)(CInt(batch.SourceID), Function(x) x.TransactionNo, batch.TransactionNo)
        Next
    End Sub

    Protected Overrides Function LoadSheet() As DTO.Base.Core.IMainBusinessObject
        Me.ShowProgress("Loading data")
        Dim batchDTO As POReceiptBaseDTO
        Try
            batchDTO = Me.SpreadsheetIOAPI.LoadSheet(Of POReceiptBaseDTO)()
        Catch ex As Exception
            Throw
        Finally
            Me.HideProgress()
        End Try
        Return batchDTO
    End Function

    ''' <summary>
    ''' Fills one sheet row from a purchase order line; outstanding quantity is ordered minus
    ''' received, so 10 ordered with 4 received writes 6.
    ''' </summary>
    Private Sub PopulatePOLine(ByRef lRow As Integer, ByRef poDetailDTO As PODetailDTO)
        With poDetailDTO
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDTO)(lRow, Function(x) x.POLineNumber, .OrderLineNo)
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDTO)(lRow, Function(x) x.PODetail.Warehouse, .Warehouse)
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDTO)(lRow, Function(x) x.PODetail.Product, .Product)
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDetailDTO)(lRow, Function(x) x.OutStandingQty, (.QtyOrdered.Transaction - .QtyReceived.Transaction))
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDTO)(lRow, Function(x) x.PODetail.UnitCode, .UnitCode)
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDTO)(lRow, Function(x) x.PODetail.Description, .Description)
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDTO)(lRow, Function(x) x.PODetail.LongDescription, .LongDescription)
            Me.SpreadsheetIOAPI.PutValue(Of POReceiptDTO)(lRow, Function(x) x.Price, .Price)

        End With
    End Sub
    Public Sub ClearPOLine(ByRef row As Integer)
        ' Ranges are defined before any column is cleared, as in ValidateRanges and
        ' ActSheetChange.
        Me.Defineranges()
        With Me.SpreadsheetIOAPI
            .ClearRange(Of PODetailDTO)(Function(x) x.Warehouse, row)
            .ClearRange(Of PODetailDTO)(Function(x) x.Product, row)
            .ClearRange(Of POReceiptDetailDTO)(Function(x) x.OutStandingQty, row)
            .ClearRange(Of PODetailDTO)(Function(x) x.UnitCode, row)
            .ClearRange(Of PODetailDTO)(Function(x) x.Description, row)
            .ClearRange(Of PODetailDTO)(Function(x) x.Price, row)
        End With
    End Sub

    Protected Overrides ReadOnly Property HelpFileName As String
        Get
            Return "POReceiptsOverview.html"
        End Get
    End Property

    Public Sub New(poReceiptsAPI As IPOReceiptsAPI)

        MyBase.New(poReceiptsAPI)

        ' Assigned through the field, so the licence flag set in the POReceiptsAPI setter is not
        ' applied here.
        _poReceiptsAPI = poReceiptsAPI
        _fastEntryMode = False
        ' Change handling starts enabled with no pending edits, so the first PO number entered
        ' loads without a confirmation prompt.
        _checkForChanges = True
        _changeSinceLoad = False

    End Sub

    Private Sub ActSheetChange(target As Microsoft.Office.Interop.Excel.Range) Handles _actSheet.Change

        Try

            If target Is Nothing Then
                Exit Sub
            End If

            'Exit the sub if fast entry is not set.
            If Not SpreadsheetAPI.CheckFastEntry Then
                Exit Sub
            End If

            If Not _checkForChanges Then
                Exit Sub
            End If

            ' Multi-cell changes, such as a paste, are ignored unless LoadOrderOnEntry is on.
            If (target.Columns.Count > 1 OrElse target.Rows.Count > 1) AndAlso Not Me.OptionsConfigurationProvider.GetBooleanValue("LoadOrderOnEntry") Then
                Exit Sub
            End If

            Dim sPORange As String = ""

            Defineranges()

            With Me.SpreadsheetIOAPI
                Dim orderNoRange As Microsoft.Office.Interop.Excel.Range

                ' Builds the sheet-qualified name of the PO number range from the metadata cache,
                ' so the lookup resolves on the bound sheet.
                sPORange = New Types.MetaData.ExcelRangeNames(Function() _actSheet.Name).FullRangeName(ExcelMetaDataCache.GetData().Item(Of POReceiptDTO)(Function(x) x.PONumber))

                Try
                    orderNoRange = _actSheet.Range(sPORange)
                Catch ex As Exception
                    Throw New Exceptions.ExceleratorException("No " + sPORange + " range")
                End Try

                ' Fast entry works from a single PO number, so a multi-row PO number range is
                ' rejected.
                If orderNoRange.Rows.Count > 1 Then
                    Throw New Exceptions.ExceleratorException("Only use fast entry with a single PO Number")
                End If

                If String.IsNullOrWhiteSpace(CStr(orderNoRange.Value)) Then
                    Exit Sub
                End If

                Dim rngIntersect As Microsoft.Office.Interop.Excel.Range = _actSheet.Application.Intersect(orderNoRange, target)

                'Otherwise, not on the same row
                If rngIntersect Is Nothing AndAlso Not Me.OptionsConfigurationProvider.GetBooleanValue("LoadOrderOnEntry") Then

                    ' The change was not in the PO number cell, so this checks for a changed PO
                    ' line number and loads only that line.
                    PopulateOnLoadOnEntry(CStr(orderNoRange.Value), target)

                    Exit Sub
                End If

                ' A change in the PO number cell reloads the whole order from row 1; any other
                ' change only marks the sheet as edited.
                If Not rngIntersect Is Nothing Then
                    If _changeSinceLoad Then

                        If String.IsNullOrWhiteSpace(orderNoRange.Value) Then
                            If MessageBox.Show("Do you want to clear sheet?",
                                               Application.ProductName,
                                               MessageBoxButtons.OKCancel, MessageBoxIcon.Error) = DialogResult.OK Then
                                MyBase.ClearAllRanges()
                                Exit Sub
                            End If
                        End If

                        If MessageBox.Show("Load PO and lose changes?",
                                           Application.ProductName,
                                           MessageBoxButtons.OKCancel, MessageBoxIcon.Error) = DialogResult.Cancel Then
                            Exit Sub
                        End If
                    End If

                    ValidateRanges()
                    _checkForChanges = False

                    ' With LoadOrderOnEntry on, an empty line number array is passed; otherwise a
                    ' one-element array holding 0, since New Integer(0) {} has upper bound 0.
                    PopulateWithPODetails(orderNoRange.Value, 1, If(Me.OptionsConfigurationProvider.GetBooleanValue("LoadOrderOnEntry"), (New List(Of Integer)).ToArray(), New Integer(0) {}))

                    _checkForChanges = True
                Else
                    _changeSinceLoad = True
                End If
            End With
        Catch ex As Exception

            ' Restores change handling when a load fails part way, otherwise later edits would be
            ' ignored.
            _checkForChanges = True
            Me.HandleAppException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' While fast entry is on, each value typed on the sheet comes here first; the sheet's own
    ''' change event (ActSheetChange) follows for the same cell, on the sheet it was typed on.
    ''' </summary>
    Public Overrides Sub OnFastEntry(enteredValue As String)
        ' Binding here is what routes the Change event that follows the fast-entry value to
        ' ActSheetChange for this sheet.
        _actSheet = CObj(SpreadsheetAPI).ActiveWrkSheet
        MyBase.OnFastEntry(enteredValue)
    End Sub

    ''' <summary>
    ''' Loads one PO line when a cell in the PO line number range changes; a missing range or a
    ''' blank cell makes it return without action.
    ''' </summary>
    Private Overloads Sub PopulateOnLoadOnEntry(poNumber As String, target As Microsoft.Office.Interop.Excel.Range)

        With Me.SpreadsheetIOAPI
            Dim orderNoRange As Microsoft.Office.Interop.Excel.Range

            Dim sPORange As String = New Types.MetaData.ExcelRangeNames(Function() _actSheet.Name).FullRangeName(ExcelMetaDataCache.GetData().Item(Of POReceiptDTO)(Function(x) x.POLineNumber))

            Try
                orderNoRange = _actSheet.Range(sPORange)
            Catch ex As Exception
                Exit Sub
            End Try

            Dim rngIntersect As Microsoft.Office.Interop.Excel.Range = _actSheet.Application.Intersect(orderNoRange, target)

            If rngIntersect Is Nothing Then
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(rngIntersect.Value) Then
                Exit Sub
            End If

            ValidateRanges()
            _checkForChanges = False

            Dim lStartRow As Integer
            ' InAnyRange gives back the row of the current entry, and a negative row means it lies
            ' outside the ranges, so nothing is loaded.
            .InAnyRange(lStartRow)

            If lStartRow >= 0 Then
                PopulateWithPODetails(poNumber, lStartRow, New List(Of Integer)({CInt(target.Value)}).ToArray())
            End If

            _checkForChanges = True
        End With

    End Sub

    Private Overloads Sub PopulateWithPODetails(ByRef sPONumber As String, ByRef lStartRow As Integer, lineNumber() As Integer)

        ' A missing order stops the load with an error, while an order with errors is still loaded
        ' after its first error is published.
        Dim poDTO As POOrderDTO = Me.POReceiptsAPI.ValidateOrder(sPONumber, lineNumber)

        If poDTO Is Nothing Then
            Throw New Exceptions.ExceleratorException(String.Format("{0} - does not exist.", sPONumber))
        End If

        If poDTO.HasErrors Then
            EventPublisher.Publish(New Types.Events.BusinessErrorDTOEvent(poDTO.ErrorList(0)))
        End If

        Dim clearSupplier As Boolean

        ' Starting at row 1 means a whole new order, so every range is cleared first.
        If lStartRow = 1 Then
            Me.SpreadsheetIOAPI.ClearAllRanges(True)
        End If

        ' When the supplier range spans only one row, the supplier always goes in row 1; otherwise
        ' it goes on the start row next to its lines.
        clearSupplier = (Me.SpreadsheetIOAPI.GetRowCount(Types.MetaData.ExUtils.GetFullPropertyName(Of POReceiptBatchDTO)(Function(x) x.Supplier)) = 1)


        Me.SpreadsheetIOAPI.PutValue((If(clearSupplier, 1, lStartRow)), Types.MetaData.ExUtils.GetFullPropertyName(Of POReceiptBatchDTO)(Function(x) x.Supplier), poDTO.Supplier)

        Dim lRow As Integer = lStartRow

        ' Lines go on consecutive rows, so an order of three lines starting at row 5 fills rows 5,
        ' 6 and 7.
        For Each poDTOLine As PODetailDTO In poDTO.PODetailDTOList
            PopulatePOLine(lRow, poDTOLine)
            lRow += 1

        Next

        _changeSinceLoad = False

    End Sub

    Private Function POReceiptServiceQtyRecMoreThanOut(ByRef poReceiptDTO As POReceiptDTO, ByRef dQtyAlreadyRec As Double, ByRef dQtyOut As Double) As Boolean

        With poReceiptDTO

            Dim errorMessage = "Order " & .PONumber & ", Line " & .POLineNumber & " Total already received  (" & dQtyAlreadyRec & ") and received qty (" & .TotalQtyReceived.Transaction & ") is greater than ordered (" & dQtyOut & ")"

            If _isValidationMode Then
                Return True
            End If


            Return DisplayReceiptQuestion(errorMessage)

        End With

    End Function

    Private Function DisplayReceiptQuestion(message As String) As Boolean
        Dim question As New Forms.UserPrompt

        ' Once an Accept All or a decline has been recorded, the stored answer is returned without
        ' showing the prompt.
        If _overReceiptAction = OverLimitOptions.ContinueAsking Then

            With question
                .ButtonMode = 3
                .YesCaption = "Accept"
                .YesAllCaption = "Accept All"
                If _isValidationMode Then
                    .CancelButtonCaption = "Stop"
                End If
                .ShowProgress(message, True)

                ' YesButtonResult 1 accepts this line only; 2 accepts this line and every later
                ' line in the run.
                If .YesButtonResult = 1 Then
                    Return True
                ElseIf .YesButtonResult = 2 Then
                    Me._overReceiptAction = OverLimitOptions.AcceptAll
                    Return True
                Else
                    ' Any other button declines this line; during validation it also declines
                    ' every later line.
                    If _isValidationMode Then
                        Me._overReceiptAction = OverLimitOptions.DeclineAll
                    End If
                    Return False
                End If
            End With
        Else
            Return If(_overReceiptAction = OverLimitOptions.DeclineAll, False, True)
        End If

    End Function

    Public Overrides Function GetOptions() As List(Of ApplicationElement)
        Dim options As New List(Of ApplicationElement)

        options = MyBase.GetOptions

        ' LoadOrderOnEntry and BlankCarriesForward are read by this class; the other two keys are
        ' only added to the options list here.
        options.Add(New ApplicationElement With {.Description = "Browse only for supplier?", .Key = "BrowseOnlyForSupplier", .ValueType = ValueType.Boolean})
        options.Add(New ApplicationElement With {.Description = "Show comments on browse?", .Key = "ShowCommentsOnBrowse", .ValueType = ValueType.Boolean})
        options.Add(New ApplicationElement With {.Description = "Load order on entry?", .Key = "LoadOrderOnEntry", .ValueType = ValueType.Boolean})
        options.Add(New ApplicationElement With {.Description = "Blank carries forward?", .Key = "BlankCarriesForward", .ValueType = ValueType.Boolean})

        Return options

    End Function

    Public Sub About()

    End Sub


    Public Overrides Function ValidateRanges() As IList(Of ErrorMessageDTO)

        ' Ranges are defined before the base check, because it validates the named ranges that
        ' Defineranges sets up.
        Defineranges()
        Return MyBase.ValidateRanges()

    End Function

    Protected Overrides Sub AddExcelMetaData(apiMetaDataList As Prilelia.API.Types.MetaData.MetaDataDefinition)
    End Sub


    Private _keyRangeName As String
    Public Overrides ReadOnly Property KeyRangeName As String
        Get
            ' Resolved on first read and cached, so the full property name of QtyReceived is built
            ' only once.
            If _keyRangeName Is Nothing Then
                _keyRangeName = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of PODetailDTO)(Function(x) x.QtyReceived)
            End If
            Return _keyRangeName
        End Get
    End Property

End Class
