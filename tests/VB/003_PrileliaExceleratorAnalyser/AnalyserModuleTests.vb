Imports System.Reflection
Imports Autofac
Imports Autofac.Events
Imports Prilelia.Excelerator.Analyser
Imports Prilelia.Excelerator.Types.Events
Imports Prilelia.Sage1000.UI.Models
Imports Prilelia.Sage1000.UI.Services
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Tests.IxleVoStandard
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Namespace IxleVoAnalyserModule

    ''' <summary>What the add-in's dialogs would show: confirmations are answered yes, warnings with cancel.</summary>
    Public Class ShownToUser
        Implements IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent),
            IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent), IHandleEvent(Of BusinessWarningUIEvent)

        ''' <summary>
        ''' Both lists belong to the one instance that every module built by the class fixture
        ''' reports to, so entries from earlier tests stay in them unless cleared.
        ''' </summary>
        Public ReadOnly Messages As New List(Of String)
        Public ReadOnly Errors As New List(Of ErrorMessageDTO)

        Public Sub Handle(e As DisplayConfirmationEvent) Implements IHandleEvent(Of DisplayConfirmationEvent).Handle
            ' Every confirmation is answered yes, so flows that ask go on without a dialog.
            e.Result = True
        End Sub
        Public Sub Handle(e As InformationEvent) Implements IHandleEvent(Of InformationEvent).Handle
            Messages.Add(e.Message)
        End Sub
        Public Sub Handle(e As ValidationResultsAlertEvent) Implements IHandleEvent(Of ValidationResultsAlertEvent).Handle
            Errors.AddRange(e.validationResults)
        End Sub
        Public Sub Handle(e As BusinessErrorDTOEvent) Implements IHandleEvent(Of BusinessErrorDTOEvent).Handle
            Errors.Add(e.ErrorMessageDto)
        End Sub
        Public Sub Handle(e As AppExceptionEvent) Implements IHandleEvent(Of AppExceptionEvent).Handle
            Messages.Add(e.Exception.Message)
        End Sub
        Public Sub Handle(e As RangeValidationResultsEvent) Implements IHandleEvent(Of RangeValidationResultsEvent).Handle
            Errors.AddRange(e.validationResults)
        End Sub
        Public Sub Handle(e As BusinessWarningUIEvent) Implements IHandleEvent(Of BusinessWarningUIEvent).Handle
            Errors.Add(e.WarningArgs.WarningData)
        End Sub
    End Class

    ''' <summary>The licence check the program hands the server API, as licensed.</summary>
    Public Class LicenceCheckDouble
        Implements Prilelia.API.Types.Core.ILicenceCheck

        Public Function GetLicenceSummary(productCode As String) As Prilelia.API.Types.Licence.LicenceDataDTO Implements Prilelia.API.Types.Core.ILicenceCheck.GetLicenceSummary
            ' Every product code is reported as licensed, with the Standard licence type.
            Return New Prilelia.API.Types.Licence.LicenceDataDTO() With {.IsLicenced = True, .LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard}
        End Function

        Public ReadOnly Property LicenceType As Prilelia.API.Types.Licence.LicenceType = Prilelia.API.Types.Licence.LicenceType.Standard Implements Prilelia.API.Types.Core.ILicenceCheck.LicenceType
    End Class

    ''' <summary>The module's factory as the module definition names it, with the server API's licence check behind the double.</summary>
    Public Class AnalyserFactory
        Inherits Prilelia.Excelerator.Analyser.ExceleratorFactory

        Protected Overrides Function InternalCreateExcelerator(parentScope As ILifetimeScope) As Prilelia.Excelerator.Core.ExceleratorBase
            Dim analyser = MyBase.InternalCreateExcelerator(parentScope)
            ' This runs after the base factory has built the module. It puts the double on the
            ' object ApplicationContext returns under "BudgetActualsAPI", the object the module
            ' uses to reach the server.
            CType(ApplicationContext.GetObject("BudgetActualsAPI"), Prilelia.IxleVo.BudgetActuals.BudgetActualsAPI).LicenceCheck = New LicenceCheckDouble()
            Return analyser
        End Function
    End Class

    ''' <summary>
    ''' An analyser sheet in Excel (nominal codes, descriptions, this year's period 02 and year to
    ''' date, and the first budget's period 02), on the demo
    ''' company's database that the connection settings name, with the module as its factory makes it.
    ''' </summary>
    Public Class AnalyserSheet
        Public ReadOnly Property Db As New StandardDatabase()
        Public ReadOnly Property Excel As New Excel.Application()
        Public ReadOnly Property User As New ShownToUser()
        Public ReadOnly Property Sheet As Excel.Worksheet

        Public Sub New()
            ' Wait blocks until the connection settings are saved, so the database is named before
            ' any module is built.
            Db.ConnectionService().SaveConnectionSettings(New DBConnectionParametersArgs(Db.Model("ixlevo"))).Wait()
            Sheet = CType(Excel.Workbooks.Add().ActiveSheet, Excel.Worksheet)
            For Each range In {("BudgetActualsDTO.Code", "A"), ("BudgetActualsDTO.Description", "B"),
                               ("BudgetActualsDTO.CurrentYearActuals.Period02", "C"), ("BudgetActualsDTO.CurrentYearActuals.YearToDateBalance", "D"),
                               ("BudgetActualsDTO.Budgets_1.Period02", "E")}
                ' Each name is the sheet's name, "__", then the field, and it covers rows 2 to 9
                ' of its column. For ("BudgetActualsDTO.Code", "A") the name points at $A$2:$A$9
                ' on this sheet.
                Excel.ActiveWorkbook.Names.Add(Sheet.Name & "__" & range.Item1, "=" & Sheet.Name & "!$" & range.Item2 & "$2:$" & range.Item2 & "$9")
            Next
        End Sub

        ''' <summary>
        ''' Each call builds a new container and module, while the Excel instance, the sheet and
        ''' User stay the same across calls.
        ''' </summary>
        Public Function AnalyserModule() As Excelerator
            Dim builder As New ContainerBuilder()
            ' RegisterEventing delivers each published event to the registered IHandleEvent
            ' handlers, which is how User sees what dialogs would show.
            builder.RegisterEventing()
            builder.RegisterInstance(Excel).As(Of Excel.Application)()
            builder.RegisterType(Of Prilelia.Excelerator.ExceleratorFactoryBase.GlobalEventHandler)().AsSelf().As(Of IHandleEvent(Of IGlobalEvent))().InstancePerLifetimeScope()
            ' The one User instance is registered under all seven event handler interfaces it
            ' implements.
            builder.RegisterInstance(User).As(Of IHandleEvent(Of DisplayConfirmationEvent), IHandleEvent(Of InformationEvent), IHandleEvent(Of ValidationResultsAlertEvent))() _
                .As(Of IHandleEvent(Of BusinessErrorDTOEvent), IHandleEvent(Of AppExceptionEvent), IHandleEvent(Of RangeValidationResultsEvent))().As(Of IHandleEvent(Of BusinessWarningUIEvent))()
            Dim factory As New AnalyserFactory()
            ' CreateExcelerator is called through IExceleratorFactory, and the result is cast to
            ' the analyser's Excelerator.
            Return CType(CType(factory, Prilelia.Excelerator.IExceleratorFactory).CreateExcelerator(builder.Build()), Excelerator)
        End Function

        Public Function Cell(address As String) As Object
            ' Excel returns numbers as Double and empty cells as Nothing, which is why the checks
            ' compare against values such as 250.0 and Nothing.
            Return Sheet.Range(address).Value
        End Function
    End Class

    ''' <summary>
    ''' The class fixture gives every test in this class the same AnalyserSheet. Tests in one xUnit
    ''' collection do not run in parallel, but cells and User's lists carry over from test to test.
    ''' </summary>
    <Collection("IxleVo standard")>
    Public Class AnalyserModuleTests
        Implements IClassFixture(Of AnalyserSheet)

        Private ReadOnly _sheet As AnalyserSheet

        Public Sub New(sheet As AnalyserSheet)
            _sheet = sheet
        End Sub

        ''' <summary>The download as Download hands it on when the form's OK is pressed: the year to date
        ''' to period 02, the codes from 100-4000 to 100-5000 or the sheet's own, the budget chosen, and
        ''' a condition row of the form (the field, the wording and the value) if given.</summary>
        Private Sub Download(budget As String, Optional fromSheetCodes As Boolean = False, Optional condition As Tuple(Of String, String, Double) = Nothing)
            ' YTDPeriod "2" makes the year to date run to period 02, and the codes from 100-4000
            ' to 100-5000 are what the download asks for.
            Dim view As New BudgetDownloadView With {.StartPostCode = "100-4000", .EndPostCode = "100-5000", .YTDPeriod = "2"}
            ' A budget of Nothing downloads actuals only.
            view.BudgetCode(0) = budget
            Dim analyser = _sheet.AnalyserModule()
            analyser.ValidateRanges()
            ' ImportIntoSheet is non-public, so it is reached by reflection. Its third parameter
            ' is a generic list, created empty from that parameter's own type.
            Dim import = GetType(Excelerator).GetMethod("ImportIntoSheet", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim conditions = CType(Activator.CreateInstance(import.GetParameters()(2).ParameterType), Collections.IList)
            If condition IsNot Nothing Then
                ' The form's field list holds each field's range name, from the module's layout.
                Dim layout = CType(GetType(Excelerator).GetProperty("ExcelMetaData", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(analyser), Prilelia.Excelerator.Types.MetaData.ExcelMetaDataDTO)
                ' The condition's element type is built from the field's range name, the value and
                ' the wording, in that order. This differs from the tuple's order: field, wording,
                ' value.
                conditions.Add(Activator.CreateInstance(import.GetParameters()(2).ParameterType.GetGenericArguments()(0), layout(condition.Item1).RangeName, condition.Item3, condition.Item2))
            End If
            Try
                import.Invoke(analyser, {view, fromSheetCodes, conditions})
            Catch e As TargetInvocationException
                ' The reflected call wraps any exception in TargetInvocationException, so the
                ' inner exception is rethrown. Callers then see the module's own exception.
                Throw e.InnerException
            End Try
        End Sub

        <Fact>
        Public Sub ARangeIsDownloadedWithItsActuals()
            Download(Nothing)

            ' Only 100-4000 and 100-5000 are downloaded, so A4, the third row of the range, stays
            ' empty.
            Assert.Equal({"100-4000", "100-5000", Nothing}, {_sheet.Cell("A2"), _sheet.Cell("A3"), _sheet.Cell("A4")})
            ' Row 3 holds 100-5000, whose period 02 and year to date balance are both 250.
            Assert.Equal({250.0, 250.0}, {_sheet.Cell("C3"), _sheet.Cell("D3")})
        End Sub

        <Fact>
        Public Sub ARangeIsDownloadedWithTheChosenBudget()
            Download("BUD1")

            ' With BUD1 chosen, column E holds the first budget's period 02, -300 for 100-4000.
            Assert.Equal({"100-4000", -250.0, -300.0}, {_sheet.Cell("A2"), _sheet.Cell("C2"), _sheet.Cell("E2")})
        End Sub

        <Fact>
        Public Sub AConditionWithADecimalValueFiltersTheRangeUnderAnyCulture()
            ' Where the decimal separator is a comma, as a German user's Windows has it.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            ' Under de-DE the decimal separator is a comma, so 249.5 formats as "249,5". The
            ' Finally block restores the thread's culture so later tests on this thread are
            ' unaffected.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                ' Only 100-5000, with a year to date of 250, passes "greater than 249.5", so it
                ' moves up to A2 and A3 is left empty.
                Download(Nothing, condition:=Tuple.Create("BudgetActualsDTO.CurrentYearActuals.YearToDateBalance", "is greater than", 249.5))
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try

            Assert.Equal({"100-5000", Nothing}, {_sheet.Cell("A2"), _sheet.Cell("A3")})
        End Sub

        <Fact>
        Public Sub TheDialogsEqualsConditionFiltersTheRange()
            ' "equals" with 250.0 keeps only 100-5000, the same outcome as the greater-than test.
            Download(Nothing, condition:=Tuple.Create("BudgetActualsDTO.CurrentYearActuals.YearToDateBalance", "equals", 250.0))

            Assert.Equal({"100-5000", Nothing}, {_sheet.Cell("A2"), _sheet.Cell("A3")})
        End Sub

        <Fact>
        Public Sub AConditionOnTheCurrentPeriodBalanceFiltersOnThatPeriodsColumn()
            ' The form's period list gives the period as a plain number, "2".
            Download(Nothing, condition:=Tuple.Create("BudgetActualsDTO.CurrentYearActuals.CurrentPeriodBalance", "equals", 250.0))

            Assert.Equal({"100-5000", Nothing}, {_sheet.Cell("A2"), _sheet.Cell("A3")})
        End Sub

        <Fact>
        Public Sub TheSheetsCodesAreDownloadedWithTheChosenBudget()
            ' The fixture's sheet keeps earlier downloads' codes, so rows 2 to 9 are emptied and
            ' only A2 holds 100-5000.
            For row = 2 To 9
                _sheet.Sheet.Range("A" & row).Value = If(row = 2, "100-5000", Nothing)
            Next

            Download("BUD1", fromSheetCodes:=True)

            ' 100-5000 comes back with period 02 actuals of 250 and BUD1's period 02 of 200, and
            ' A3 stays empty because the sheet listed no other code.
            Assert.Equal({"100-5000", 250.0, 200.0, Nothing}, {_sheet.Cell("A2"), _sheet.Cell("C2"), _sheet.Cell("E2"), _sheet.Cell("A3")})
        End Sub

        ''' <summary>Calls a member of the module that stands behind a WPF window.</summary>
        Private Shared Function Behind(analyser As Excelerator, owner As Type, member As String, argument As Object) As Object
            Try
                ' The method is looked up as a non-public instance member of owner and invoked
                ' with the single argument.
                Return owner.GetMethod(member, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(analyser, {argument})
            Catch e As TargetInvocationException
                Throw e.InnerException
            End Try
        End Function

        ''' <summary>
        ''' The adjustments of an analysis sheet as CalculateAdjustments hands them on behind the WPF
        ''' window that confirms them (the posting sheets' layout is 002's, whose fields name a WPF type,
        ''' so the calculation itself can't run here): 50 moved between 100-4000 and 100-6000. The
        ''' journal is dated in its confirmation dialog, then saved.
        ''' </summary>
        Private Function SaveAdjustments(analyser As Excelerator, dated As Date) As NLJournalBaseDTO
            Dim adjustments As New PostingTransactionBaseDTO()
            ' The two lines, 50 and -50, balance to zero.
            For Each line In {("100-4000", 50.0), ("100-6000", -50.0)}
                adjustments.NewTransactionList.Add(New PostingTransactionDTO With {.PostingCode = line.Item1, .TransactionValue = line.Item2, .Description = "Adj. 100-4000"})
            Next
            ' AdjustmentJournal shows the confirmation modally on this thread, so a WinForms timer
            ' ticking in that dialog's loop finds the form by name, sets the date and presses OK.
            Dim answer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        Dim dialog = System.Windows.Forms.Application.OpenForms.OfType(Of System.Windows.Forms.Form)().FirstOrDefault(Function(f) f.Name = "FrmConfirmSave")
                                        If dialog Is Nothing Then Return
                                        answer.Stop()
                                        CType(dialog.Controls.Find("TDBDate", True).Single(), System.Windows.Forms.DateTimePicker).Value = dated
                                        CType(dialog.Controls.Find("CmdOk", True).Single(), System.Windows.Forms.Button).PerformClick()
                                    End Sub
            answer.Start()

            ' AdjustmentJournal returns the journal the confirmed dialog produced; AttemptSave is
            ' then called on it.
            Dim journal = CType(Behind(analyser, GetType(Excelerator), "AdjustmentJournal", adjustments), NLJournalBaseDTO)
            ' Non-public reflection on a derived type does not reach a base class's private
            ' members, so AttemptSave is looked up on ExceleratorBase.
            Behind(analyser, GetType(Prilelia.Excelerator.Core.ExceleratorBase), "AttemptSave", journal)
            Return journal
        End Function

        <Fact>
        Public Sub AnAdjustmentJournalIsBuiltAndSavedUnposted()
            Dim analyser = _sheet.AnalyserModule()
            Dim journal = SaveAdjustments(analyser, New Date(2026, 3, 20))
            ' The saved journal is read back by the item number the save gave the first journal
            ' entry.
            Dim saved = analyser.BudgetActualsAPI.GetUnpostedJournals(journal.NLJournalsList(0).ItemNo)
            ' Codes are trimmed before comparing, and TransactionValue is read through Value.
            Assert.Equal({("100-4000", 50.0), ("100-6000", -50.0)}, saved.NLJournalDetailList.Select(Function(d) (d.NominalCode.Trim(), d.TransactionValue.Value)))
        End Sub

        <Fact>
        Public Sub AnAdjustmentJournalDatedOutsideTheOpenPeriodsIsAWarning()
            ' As with the dialog's default date, today, when today is outside the open periods.
            _sheet.User.Errors.Clear()
            Dim journal = SaveAdjustments(_sheet.AnalyserModule(), New Date(2027, 6, 1))
            Assert.Contains(_sheet.User.Errors, Function(e) TypeOf e Is WarningMessageDTO)
            ' An empty item number shows the journal was not saved.
            Assert.True(String.IsNullOrWhiteSpace(journal.NLJournalsList(0).ItemNo))
        End Sub

        <Fact>
        Public Sub AnAdjustmentYearTypedWhereAdjustmentJournalsAreNotAllowedIsRefused()
            ' The demo company's NLADJOPEN is NO, so the year list offers no "A"; the user types it.
            Dim answer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        Dim dialog = System.Windows.Forms.Application.OpenForms.OfType(Of System.Windows.Forms.Form)().FirstOrDefault(Function(f) f.Name = "FrmConfirmSave")
                                        If dialog Is Nothing Then Return
                                        answer.Stop()
                                        ' Setting Text types "A" into the year box even though its
                                        ' list does not offer it.
                                        dialog.Controls.Find("TDBCYear", True).Single().Text = "A"
                                        Try
                                            CType(dialog.Controls.Find("CmdOk", True).Single(), System.Windows.Forms.Button).PerformClick()
                                        Catch
                                            ' The refusal's message box is WPF, which does not load here; the user then cancels.
                                            CType(dialog.Controls.Find("CmdCancel", True).Single(), System.Windows.Forms.Button).PerformClick()
                                        End Try
                                    End Sub
            answer.Start()

            ' The dialog is cancelled, so AdjustmentJournal returns Nothing. An empty transaction
            ' set is enough because no journal is built.
            Assert.Null(Behind(_sheet.AnalyserModule(), GetType(Excelerator), "AdjustmentJournal", New PostingTransactionBaseDTO()))
        End Sub

        <Fact>
        Public Sub ClearingACellOfARangeWithSomeFormulasLeavesTheRangeAsAWholeClearDoes()
            ' The posting sheets' reader and writer, as the module's factory joins it to Excel.
            Dim io = _sheet.AnalyserModule().CustomSpreadSheetObjProvider.SpreadsheetIO
            _sheet.Sheet.Range("C2").Value = 5.0
            ' C3 holds a formula between two plain values, so the range mixes formulas and
            ' constants.
            _sheet.Sheet.Range("C3").Formula = "=C2*2"
            _sheet.Sheet.Range("C4").Value = 7.0
            Try
                ' The range name is the sheet-prefixed one AnalyserSheet created. After the call,
                ' C2, C3's formula and C4 are all expected unchanged.
                io.ClearRange(_sheet.Sheet.Name & "__BudgetActualsDTO.CurrentYearActuals.Period02", 3)

                Assert.Equal({5.0, "=C2*2", 7.0}, {_sheet.Cell("C2"), _sheet.Sheet.Range("C3").Formula, _sheet.Cell("C4")})
            Finally
                ' Column C is emptied whatever the outcome, so these values do not carry into
                ' later tests on the shared sheet.
                _sheet.Sheet.Range("C2:C9").ClearContents()
            End Try
        End Sub

        <Fact>
        Public Sub ADrillDownOutsideTheRangesIsRefused()
            Dim excelerator = _sheet.AnalyserModule()
            ' H20 lies outside every named range, which cover only columns A to E, rows 2 to 9.
            _sheet.Sheet.Range("H20").Select()

            ' ThrowsAny accepts any exception type, so only the message is checked.
            Dim refused = Assert.ThrowsAny(Of Exception)(Sub() excelerator.TransactionDrillDown(Nothing))

            Assert.Equal("Not in a valid excel cell for transaction drilldown", refused.Message)
        End Sub
    End Class
End Namespace
