' Implements the spreadsheet API for a running Excel application by keeping workbook names that
' tie metadata fields to single-column cell ranges, each named from a sheet prefix, "__" and the
' field's range name. Metadata fields resolve to cells through ExcelMetaData, RangeNames and the
' workbook's Names collection, and RangeGroupStatus holds the per-range state that validation,
' overlap checks and formatting read. Whenever names are corrected, loaded or copied,
' RangeGroupStatus is reset and rebuilt, and sheet-level changes end with DesignChanged. Excel
' events for sheet and workbook activation call the RebindRange delegate, and sheet changes feed
' single typed values out as value-entered events while fast entry is on.
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing
Imports Prilelia.Wpf
Imports Prilelia.Wpf.Enums
Imports System.IO
Imports System.Windows.Forms
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Core
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Designer
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Excelerator.Exceptions
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core

Namespace Prilelia.Excelerator.ExcelInterface
Partial Public Class ExcelSpreadsheetAPI
    Inherits SpreadsheetInterface.SpreadsheetAPIBase

#Region "Declarations"

    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whatever Application is stored here, so
    ''' assigning CurrentApplication moves the SheetActivate, SheetChange and WorkbookActivate
    ''' handlers to the new instance.
    ''' </summary>
    Private WithEvents _currentApplication As Excel.Application
    ''' <summary>
    ''' Set to the single changed cell just before the value-entered event is raised for it.
    ''' </summary>
    Private _sheetChangeRange As Excel.Range
    ''' <summary>
    ''' Switch read by the SheetChange handler; only Start, Stop, Suspend and Resume below change
    ''' it.
    ''' </summary>
    Private _checkFastEntry As Boolean
    ''' <summary>
    ''' Setting saved by SuspendFastEntry so that ResumeFastEntry can put it back.
    ''' </summary>
    Private _resumeFastEntry As Boolean
    ''' <summary>
    ''' Re-entrancy guard that is True only while SheetChange is raising its value-entered event.
    ''' </summary>
    Private _IsFastEntry As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' Leaves CurrentApplication as Nothing, so it has to be assigned before any member that
    ''' reaches Excel is used, because almost every member dereferences it.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(currApp As Excel.Application)
        ' This is probably only going to by called in Unit Test harness.
        CurrentApplication = currApp
    End Sub

    Public Property CurrentApplication As Excel.Application
        Get
            Return _currentApplication
        End Get
        Set(value As Excel.Application)
            _currentApplication = value
        End Set
    End Property

    ''' <summary>
    ''' Read live on every access, so it follows whichever workbook Excel has active at the time of
    ''' the call rather than a cached one.
    ''' </summary>
    Public ReadOnly Property ActiveWrkBook As Excel.Workbook
        Get
            Return _currentApplication.ActiveWorkbook
        End Get
    End Property

    Public ReadOnly Property ActiveWrkSheet As Excel.Worksheet
        Get
            Return ActiveWrkBook.ActiveSheet
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Resolves the workbook name for the status's property, requires the range to be exactly one
    ''' column wide, and writes the row count and address back into the same status object.
    ''' </summary>
    Protected Overrides Sub ValidateRange(rngAtt As RangeStatus)
        Dim rngTemp As Excel.Range

        With rngAtt
            Try
                rngTemp = GetExcelRange(.PropertyName)
            Catch excep As System.Runtime.InteropServices.COMException
                ' Only this one COM error code is turned into the cell-editing message; any other
                ' COM error leaves the method unchanged through the bare Throw.
                If excep.ErrorCode = -2146827284L Then
                    Throw New ExceleratorException("Cannot access sheet whilst cell is being edited")
                End If

                Throw
            Catch excep As Exception
                Throw
            End Try

            ' For example, a name on B2:C5 is rejected, while B2:B5 passes.
            If rngTemp.Columns.Count > 1 Then
                Throw New SheetValidationException(String.Format("Range {0} has more than one column", .PropertyName.FullName))
            End If

            ' For a name on B2:B11, RangeSize becomes 10 and RefersTo "$B$2:$B$11", since Address
            ' with no arguments gives absolute row and column references.
            .RangeSize = rngTemp.Rows.Count
            .RefersTo = rngTemp.Address()
        End With
    End Sub


    ''' <summary>
    ''' Walks every application-level name and leaves alone any whose RefersToRange can be read. A
    ''' name whose target can no longer be resolved is matched by suffix against the metadata range
    ''' names and handed to CorrectRangeName, which renames or deletes it. The range status is
    ''' rebuilt at the end, so callers see the corrected set of names.
    ''' </summary>
    Public Overrides Sub CorrectRangeNames()
        Dim rngTemp As Excel.Range = Nothing
        ' The names are copied to a list first because CorrectRangeName can delete names while
        ' this loop is still running.
        For Each objRangeName As Excel.Name In CurrentApplication.Names.Cast(Of Excel.Name)().ToList()
            Try
                rngTemp = objRangeName.RefersToRange
            Catch ex As Exception
                ' InStr is 1-based and gives 0 when the name has no "__" separator.
                Dim oPos As Int16 = InStr(objRangeName.Name, "__")
                Dim oSN = String.Empty
                ' The first field whose RangeName is a strict suffix wins; for example,
                ' "Sheet1__Qty" matches the range name "Qty", but a name that is exactly "Qty"
                ' fails the length test and is left alone.
                For Each meta In ExcelMetaData
                    If (objRangeName.Name.Length > meta.RangeName.Length AndAlso objRangeName.Name.EndsWith(meta.RangeName)) Then
                        oSN = meta.RangeName
                        Exit For
                    End If
                Next
                Dim objSheet As Excel.Worksheet = Nothing
                If rngTemp IsNot Nothing Then objSheet = rngTemp.Parent
                If oSN <> String.Empty Then
                    ' A name without a separator is passed as both the short name and the old
                    ' name.
                    If (oPos = 0) Then
                        CorrectRangeName(objSheet, objRangeName.Name, objRangeName.Name)
                    Else
                        ' Everything before the matched suffix, so "Sheet1__Qty" with suffix "Qty"
                        ' gives "Sheet1__", which is then compared with the prefix built for the
                        ' sheet.
                        Dim sSheetName = objRangeName.Name.Substring(0, objRangeName.Name.Length - oSN.Length)
                        If objSheet Is Nothing OrElse sSheetName <> ExcelRangeNames.MultiTabSheetPrefix(rngTemp.Parent.Name) Then
                            CorrectRangeName(objSheet, oSN, objRangeName.Name)
                        End If
                    End If
                End If
            End Try
        Next

        ' Reset comes before SetRangesStatus so the rebuilt status reflects the names as they are
        ' after the corrections above.
        RangeGroupStatus.ResetRangeStatus()
        RangeGroupStatus.SetRangesStatus()
    End Sub 'CorrectRangeNames

    ''' <summary>
    ''' Builds the expected sheet-prefixed name, moves the range over to it when the old name still
    ''' resolves on the sheet, and deletes the old name. It returns True whenever the old name was
    ''' deleted and False when the old and expected names are already equal. With no sheet, the
    ''' expected name is empty, so any old name differs and is deleted from the application's names.
    ''' </summary>
    Private Function CorrectRangeName(ByRef xls As Excel.Worksheet, ByRef sShortName As String, ByRef sOldName As String) As Boolean
        Dim xRng As Excel.Range = Nothing
        Dim sNewName As String
        Try
            If Not xls Is Nothing Then
                ' If the old name does not resolve on this sheet, the lookup throws and the Catch
                ' below deletes the old name.
                xRng = xls.Range(sOldName)
            End If
            sNewName = If(xls IsNot Nothing, ExcelRangeNames.RangeNameMultiTab(xls.Name, sShortName), "")
            If sNewName <> sOldName Then
                If xRng IsNot Nothing Then
                    ' It was just the sheet name that was missing
                    xRng.Name = sNewName
                End If
                ' Sheet has been renamed. Check name exists.
                If Not xls Is Nothing Then
                    ' The worksheet's Parent is its workbook, so the old name is removed from that
                    ' workbook's names.
                    xls.Parent.Names(sOldName).Delete()
                Else
                    CurrentApplication.Names.Item(sOldName).Delete()
                End If
                Return True
            End If
        Catch ex As Exception
            ' Any failure above ends with the old name being deleted; a failure of this delete
            ' itself leaves the method as an exception.
            CurrentApplication.Names.Item(sOldName).Delete()
            Return True
        End Try
        Return False

    End Function 'CorrectRangeName


    ''' <summary>
    ''' Compares each unordered pair of statuses once: the outer index runs from 0 to n-2 and the
    ''' inner one from the next index to n-1, so three statuses give the pairs (0,1), (0,2) and
    ''' (1,2), and fewer than two statuses give no pairs.
    ''' </summary>
    Protected Overrides Sub CheckOverLappingRanges(throwExceptionOnError As Boolean)
        Dim ImEmf1 As Prilelia.Excelerator.MetaData.ExcelMetaDataField
        Dim ImEmf2 As Prilelia.Excelerator.MetaData.ExcelMetaDataField
        Dim sImDesc1 As String
        Dim sImDesc2 As String

        For oFirst = 0 To RangeGroupStatus.StatusList.Count - 2
            For oSecond = oFirst + 1 To RangeGroupStatus.StatusList.Count - 1
                ' Overlaps with a display group.  
                ImEmf1 = ExcelMetaData.Item(RangeGroupStatus.StatusList(oFirst).PropertyName.FullName)
                ImEmf2 = ExcelMetaData.Item(RangeGroupStatus.StatusList(oSecond).PropertyName.FullName)
                ' Get the titles
                sImDesc1 = If(String.IsNullOrWhiteSpace(ImEmf1.ExcelData.Description), ImEmf1.Description, ImEmf1.ExcelData.Description)
                sImDesc2 = If(String.IsNullOrWhiteSpace(ImEmf2.ExcelData.Description), ImEmf2.Description, ImEmf2.ExcelData.Description)


                Dim rngFirst = GetExcelRange(ImEmf1)
                Dim rngSecnd = GetExcelRange(ImEmf2)


                ' Intersect gives Nothing when the two ranges share no cell.
                If CurrentApplication.Intersect(rngFirst, rngSecnd) IsNot Nothing Then
                    Dim sMess1 As String = String.Format("Range {0} is overlapping {1}", sImDesc1, sImDesc2)
                    Dim sMess2 As String = String.Format("Range {0} is overlapping {1}", sImDesc2, sImDesc1)
                    ' Without throwing, two warnings are recorded, one keyed by each field, so
                    ' each range lists the overlap under its own entry; a "(Download Only)" suffix
                    ' is added to the context when either download-only flag is set. In throwing
                    ' mode the first overlapping pair stops the check with only the first message.
                    If Not throwExceptionOnError Then
                        RangeGroupStatus.ValidationErrors.Add(New WarningMessageDTO() With {.MessageId = ImEmf1.PropertyName.FullName, .Description = sMess1, .Context = sImDesc1 & If(ImEmf1.IsDownloadOnly OrElse
                                                                                                                                                                            ImEmf1.ExcelData.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly, "(Download Only)", String.Empty)})
                        RangeGroupStatus.ValidationErrors.Add(New WarningMessageDTO() With {.MessageId = ImEmf2.PropertyName.FullName, .Description = sMess2, .Context = sImDesc2 & If(ImEmf2.IsDownloadOnly OrElse
                                                                                                                                                                            ImEmf2.ExcelData.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly, "(Download Only)", String.Empty)})
                    Else
                        Throw New SheetValidationException(sMess1)
                    End If
                End If
            Next
        Next
    End Sub 'CheckOverLappingRanges

    ''' <summary>
    ''' Reads the first cell of the range bound to the property named in the literal; the company
    ''' comes back empty when that range name is absent or when there is no metadata at all.
    ''' </summary>
    Public Overrides Sub GetEnteredCompany(ByRef company As String)
        If UndefinedRangeExist(".sage_company") Then
            company = GetUndefinedStringRangeValue(".sage_company", 1)
        Else
            company = String.Empty
        End If
    End Sub 'GetEnteredCompany


    ''' <summary>
    ''' The range status is reset only when it exists, but the rebind is invoked on every sheet
    ''' activation, unlike the workbook handler, which does both only when the status exists.
    ''' </summary>
    Private Sub _currentApplication_SheetActivate(Sh As Object) Handles _currentApplication.SheetActivate
        If RangeGroupStatus Is Nothing Then
        Else
            RangeGroupStatus.ResetRangeStatus()
        End If
        RefreshRangeDisplay()
    End Sub 'Application_SheetActivate

    Public Overrides ReadOnly Property CheckFastEntry As Boolean
        Get
            Return _checkFastEntry
        End Get

    End Property

    ''' <summary>
    ''' Fast entry raises each value typed into a cell as a value-entered event until it is
    ''' stopped. Suspending keeps the setting for ResumeFastEntry to restore.
    ''' </summary>
    Public Overrides Sub StartFastEntry()
        _checkFastEntry = True
    End Sub

    ''' <summary>
    ''' Suspend saves the current switch and turns it off; Resume restores what was saved. Resume
    ''' without a prior Suspend restores False, and two Suspend calls in a row save False the second
    ''' time, so the later Resume leaves fast entry off.
    ''' </summary>
    Public Overrides Sub StopFastEntry()
        _checkFastEntry = False
    End Sub

    Public Overrides Sub SuspendFastEntry()
        _resumeFastEntry = _checkFastEntry
        _checkFastEntry = False
    End Sub

    Public Overrides Sub ResumeFastEntry()
        _checkFastEntry = _resumeFastEntry
    End Sub

    ''' <summary>
    ''' Public guard that the SheetChange handler sets around the event it raises.
    ''' </summary>
    Public Property IsFastEntry As Boolean
        Get
            Return _IsFastEntry
        End Get
        Set(value As Boolean)
            _IsFastEntry = value
        End Set
    End Property


    ''' <summary>
    ''' Acts only while fast entry is on and no earlier change is still being handled, and only for
    ''' a single cell whose new value is not blank. The changed cell is selected and recorded, its
    ''' value is raised as a value-entered event, and the previously active cell is selected again.
    ''' </summary>
    Protected Overridable Sub _currentApplication_SheetChange(Sh As Object, target As Excel.Range) Handles _currentApplication.SheetChange
        ' The IsFastEntry guard stops re-entry when a handler of the raised event writes to the
        ' sheet, which raises SheetChange again.
        If CheckFastEntry AndAlso target IsNot Nothing AndAlso Not IsFastEntry Then
            ' Multi-cell changes, such as pasting into A1:B2, and cleared cells whose value is
            ' blank are ignored.
            If target.Columns.Count <= 1 AndAlso target.Rows.Count <= 1 AndAlso Not String.IsNullOrWhiteSpace(target.Value) Then
                IsFastEntry = True
                ' The active cell is captured before target.Select changes it so that it can be
                ' reselected once the event returns.
                Dim oldRange As Excel.Range = CurrentApplication.ActiveCell
                Try
                    target.Select()
                    ' Set the sheet change event range to be the target range
                    _sheetChangeRange = target
                    'Raise the event that will put the result of the change 
                    ' in the vba.Form
                    ' Access the value raising an event - we have to be careful about reentrancy
                    RaiseValueEnteredEvent(target.Value)
                    ' Reset the active cell
                    oldRange.Select()

                Catch ex As Exception
                    Throw
                Finally
                    ' Clearing the guard in Finally means later changes are still handled after an
                    ' event handler has thrown.
                    IsFastEntry = False
                End Try
            End If
        End If
    End Sub 'Application_SheetChange 

    Private Sub _currentApplication_WorkbookActivate(Wb As Excel.Workbook) Handles _currentApplication.WorkbookActivate
        If RangeGroupStatus IsNot Nothing Then
            RangeGroupStatus.ResetRangeStatus()
            RefreshRangeDisplay()
        End If
    End Sub 'Application_WorkbookActivate

    ''' <summary>
    ''' The rebind is skipped while RebindRange is Nothing, which CopySheet uses to keep activation
    ''' events during a copy from rebinding.
    ''' </summary>
    Private Sub RefreshRangeDisplay()
        If RebindRange IsNot Nothing Then
            ' Get the XL objects
            RebindRange.Invoke()
        End If
    End Sub 'RefreshRangeDisplay


    ''' <summary>
    ''' Every GetExcelRange overload ends here; the range is looked up only among the active
    ''' workbook's names, so a name that is not there makes Names.Item fail, which ValidateRange
    ''' catches.
    ''' </summary>
    Protected Function GetExcelRange(exRng As ExcelMetaDataField) As Excel.Range
        Return CType(ActiveWrkBook.Names.Item(RangeNames.FullRangeName(exRng)), Excel.Name).RefersToRange
    End Function

    ''' <summary>
    ''' Turns a property lambda into its full property name and then resolves it through the
    ''' metadata like the string overload.
    ''' </summary>
    Protected Function GetExcelRange(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As Excel.Range
        Dim sPropertyName As String = MetaData.Utils.GetFullPropertyName(expression)
        Return GetExcelRange(sPropertyName)
    End Function

    Protected Function GetExcelRange(ByRef propertyName As PropertyName) As Excel.Range
        Return GetExcelRange(ExcelMetaData.Item(propertyName.FullName))
    End Function

    Protected Function GetExcelRange(ByRef propertyName As String) As Excel.Range
        Return GetExcelRange(ExcelMetaData.Item(propertyName))
    End Function

    ''' <summary>
    ''' Returns False at once when there is no metadata; otherwise the full range name of the field
    ''' must equal one of the application's names exactly.
    ''' </summary>
    Public Overrides Function UndefinedRangeExist(propertyName As String) As Boolean
        Dim sFullRN As String
        If ExcelMetaData.Count = 0 Then Return False
        sFullRN = RangeNames.FullRangeName(ExcelMetaData.Item(propertyName))

        Return (From nm As Excel.Name In CurrentApplication.Names Where nm.Name = sFullRN).Any
    End Function

    ''' <summary>
    ''' The index is 1-based within the range, so index 1 on B2:B5 reads B2; an empty cell gives an
    ''' empty string, and a number comes back as its text through CStr.
    ''' </summary>
    Public Overrides Function GetUndefinedStringRangeValue(propertyName As String, index As Integer) As String
        'Takes a range name and returns the first string value even if the range size > 1
        Dim rngThisRange As Excel.Range
        rngThisRange = CType(Me.GetExcelRange(propertyName)(index), Excel.Range)
        If Not rngThisRange.Value Is Nothing Then
            Return (CStr(rngThisRange.Value))
        Else
            Return (String.Empty)
        End If
    End Function 'GetUndefinedStringRangeValue

    Public Overrides Sub CopySheet(newSheetName As String)
        CopySheet(CurrentApplication.ActiveSheet, newSheetName)
        DesignChanged()
    End Sub

    ''' <summary>
    ''' Records each status range's address keyed by range name, copies the sheet, names the copy,
    ''' and then creates names over the same addresses on the new sheet. The rebind delegate is
    ''' detached for the whole copy and put back afterwards without being invoked.
    ''' </summary>
    Protected Overloads Sub CopySheet(sourceSheet As Excel.Worksheet, newSheetName As String)
        Dim dSheetNames = New Dictionary(Of String, String)()
        Dim holdRebind As Rebind ' Rename names does something to the active sheet to it overides the copy event
        ' That's why we have to unhook the rebind event
        ' The design is changed by the copy process

        ' Create a dictionary of the existing sheet names
        For Each exRngStatus In RangeGroupStatus.StatusList
            Dim meXL = ExcelMetaData.Item(exRngStatus.PropertyName.FullName)
            ' Keyed by RangeName, so two statuses that share a range name make Dictionary.Add
            ' throw before anything has been copied.
            dSheetNames.Add(meXL.RangeName, CType(Me.GetExcelRange(exRngStatus.PropertyName), Excel.Range).Address())
        Next

        ' We have to unhook the rebind other wise it looses the reference to the old name
        ' That's all we want. We will rebind on the next design change event
        holdRebind = RebindRange
        RebindRange = Nothing
        Dim activeSheet As String = sourceSheet.Name
        ' Worksheet.Copy places the copy directly after the source and makes it the active sheet,
        ' which the next statement relies on to find it.
        sourceSheet.Copy(After:=sourceSheet)

        ' Now we need to give the sheet we have created a name
        Dim copyNewSheet As Excel.Worksheet = CurrentApplication.ActiveSheet
        copyNewSheet.Name = newSheetName

        ' create the ranges that are in the rngStatusList with names
        ' relative to the offset (in dSheetNames)
        For Each exRngStatus In RangeGroupStatus.StatusList
            Dim meXL = ExcelMetaData.Item(exRngStatus.PropertyName.FullName)
            ' The recorded addresses carry no sheet part, for example "$B$2:$B$11", so the same
            ' cells are taken on the copied sheet.
            Dim cellRange As Excel.Range = copyNewSheet.Range(dSheetNames(meXL.RangeName))
            CurrentApplication.Names.Add(RangeNames.FullRangeName(meXL), cellRange)
        Next


        ' Hook up the rebind again
        RebindRange = holdRebind

    End Sub

    ''' <summary>
    ''' Deletes every name that ends with the sheet-prefixed name of a metadata field but is longer
    ''' than it, so the exact prefixed name is kept while longer names ending with it are removed.
    ''' On Error Resume Next lets a failing statement move on to the next one instead of stopping
    ''' the loop.
    ''' </summary>
    Protected Overridable Sub DeleteCopyRanges(sheetName As String)

        For Each currrange As Excel.Name In CurrentApplication.Names.Cast(Of Excel.Name)().ToList()
            On Error Resume Next
            Dim referredRange = currrange.RefersToRange
            Dim rangeNeedsDeletion As Boolean = False
            For Each meXL As ExcelMetaDataField In ExcelMetaData
                Dim excelSheetName As String = ExcelRangeNames.RangeNameMultiTab(sheetName, meXL.RangeName)
                If (currrange.Name.EndsWith(excelSheetName) And currrange.Name.Length <> excelSheetName.Length) Then
                    rangeNeedsDeletion = True
                    Exit For
                End If
            Next
            If (rangeNeedsDeletion) Then
                currrange.Delete()
            End If
        Next

    End Sub

    ''' <summary>
    ''' The names are renamed while the sheet still has its old name, because RenameNamesForNewSheet
    ''' builds each old name from wrkSheet.Name; renaming the sheet first would build the old names
    ''' from the new sheet name.
    ''' </summary>
    Public Overrides Sub RenameSheet(newName As String)
        RenameNamesForNewSheet(CurrentApplication.ActiveSheet, newName)
        ActiveWrkSheet.Name = newName
        DesignChanged()
    End Sub

    ''' <summary>
    ''' For each metadata field, the name built from the current sheet name is renamed to the one
    ''' built from newName; a name that is missing or cannot be renamed is skipped without error.
    ''' </summary>
    Private Sub RenameNamesForNewSheet(wrkSheet As Excel.Worksheet, newName As String)
        For Each xlField As ExcelMetaDataField In Me.ExcelMetaData
            Dim oldRangeName As String = ExcelRangeNames.RangeNameMultiTab(wrkSheet.Name, xlField.RangeName)
            Try
                Dim oldName As Excel.Name = CType(wrkSheet.Parent.Names(oldRangeName), Excel.Name)
                Try
                    oldName.Name = ExcelRangeNames.RangeNameMultiTab(newName, xlField.RangeName)
                Catch ex As Exception
                    ' We cannot rename the range name
                End Try
            Catch ex As Exception
                ' The range name does not exists if needed CorrectRangeNames will create it.
            End Try
        Next
    End Sub 'RenameCurrentSheet

    Protected Overrides ReadOnly Property SheetName As String
        Get
            Return CurrentApplication.ActiveSheet.Name
        End Get
    End Property

    ''' <summary>
    ''' Only names whose text starts with the active sheet name, in its CheckSheetName form, are
    ''' saved. Names that fail at any step, such as names that do not refer to a range, are skipped
    ''' by the empty Catch. A file that cannot be written raises an ExceleratorException for the
    ''' caller to show, and the saved message is not shown.
    ''' </summary>
    Public Overrides Sub SaveToRangeDefinition(fileName As String)
        'Save a group of ranges plus sheet name in an XML file
        Dim rngDefsDetail As RangeDefinitionsDetail
        Dim rngDef As RangeDefinition
        Dim rngThisRange As Excel.Range
        Dim sFixString As String
        ' Start position for Mid, so the comparison below looks at the first characters of each
        ' name.
        Dim lcheck As Integer = 1

        If Not String.IsNullOrWhiteSpace(fileName) Then
            rngDefsDetail = New RangeDefinitionsDetail()

            For Each currrange As Excel.Name In CurrentApplication.Names
                Try
                    rngThisRange = currrange.RefersToRange
                    Dim name = currrange.Name
                    ' Mid is 1-based. For example, sheet "Q1 Data" becomes "Q1_Data", and the name
                    ' "Q1_Data__Qty" yields its first 9 characters, "Q1_Data__", which match.
                    sFixString = Mid(name, lcheck, Len(CheckSheetName(CurrentApplication.ActiveSheet.Name)) + 2)
                    ' Compare the sheet names with their "__" separator
                    If StrComp(sFixString, CheckSheetName(CurrentApplication.ActiveSheet.Name) & "__", vbBinaryCompare) = 0 Then
                        rngDef = New RangeDefinition
                        With rngDef
                            ' Drops the prefix and its "__": with the sheet "Q1_Data" (7
                            ' characters), reading starts at character 10, so "Q1_Data__Qty" is
                            ' stored as "Qty".
                            .Name = Mid(currrange.Name(), Len(CheckSheetName(CurrentApplication.ActiveSheet.Name())) + 3, Len(currrange.Name()))
                            ' Get rid of sheet names
                            Dim sSpare1 = ""
                            sSpare1 = Mid(currrange.Name(), Len(CheckSheetName(CurrentApplication.ActiveSheet.Name())) + 2, Len(currrange.Name()) - Len(CheckSheetName(CurrentApplication.ActiveSheet.Name())) + 2)
                            ' Keeps everything from the "!" onward, so "=Sheet1!$B$2:$B$11" is
                            ' stored as "!$B$2:$B$11"; ReadFromDefFile turns this back into an
                            ' address on the active sheet.
                            .ReferTo = Mid(currrange.RefersTo.ToString(), InStr(1, currrange.RefersTo.ToString(), "!"), Len(currrange.RefersTo.ToString()))
                            .Format = rngThisRange.NumberFormat
                            ' Only the first conditional format of the range is saved, with its
                            ' formula and type.
                            If rngThisRange.FormatConditions.Count > 0 Then
                                .Formula1 = rngThisRange.FormatConditions(1).Formula1
                                .Type = rngThisRange.FormatConditions(1).Type
                            End If
                            If rngThisRange.Interior IsNot Nothing Then
                                If rngThisRange.Interior.Color = 0 Then '0 = black not white it seems !
                                    .RangeColour = RGB(255, 255, 255)
                                Else
                                    .RangeColour = rngThisRange.Interior.Color
                                End If
                            End If
                            If rngThisRange.FormatConditions.Count > 0 Then
                                If rngThisRange.FormatConditions(1).Interior.Color = 0 Then '0 = black not white it seems !
                                    .AlterColour = RGB(255, 255, 255)
                                Else
                                    .AlterColour = rngThisRange.FormatConditions(1).Interior.Color
                                End If
                            End If
                            ' The raw alignment constant is saved; on load only the two values
                            ' ReadFromDefFile tests are turned back into left or right alignment.
                            .Alignment = rngThisRange.HorizontalAlignment
                        End With
                        rngDefsDetail.RangeDefinitions.Add(rngDef)
                    End If
                Catch ex As Exception
                End Try
            Next

            Try
                ObjectXMLSerializer(Of RangeDefinitionsDetail).Save(rngDefsDetail, fileName)
            Catch lex As Exception
                ' The original error is kept as the inner exception.
                Throw New ExceleratorException("Cannot save the range definitions to " & fileName, lex)
            End Try

            ' Reached only after the XML file has been written.
            CustomMessage.ShowMessageWithHelp("Ranges definitions saved",
                                              "https://help.example/articles/save-and-load-range-definition",
                                              "Save definitions...",
                                              MessageBoxIcon.Information,
                                              MessageBoxButtons.OK,
                                              MessageBoxDefaultButton.Button1
                                              )
        End If 'file name ok

    End Sub 'WriteToDesignFile

    ''' <summary>
    ''' Corrects names first and, when ranges already exist, asks the user what to do: one answer
    ''' clears the formats and names that belong to the active sheet before loading, one loads on
    ''' top of the existing ranges, and cancel returns False. Any other answer falls through to the
    ''' load below. The result is True whenever the method does not return early, including for a
    ''' blank file name.
    ''' </summary>
    Public Overrides Function LoadRangeDefinition(fileName As String, extendedAttributes As ExtendedRangeAttributes) As Boolean
        'Load a group of ranges plus sheet name from an XML file
        Dim rngThisRange As Excel.Range
        ' Running this first makes StatusList reflect the current, corrected names before its
        ' count is checked.
        CorrectRangeNames()

        If Not String.IsNullOrWhiteSpace(fileName) Then
            If RangeGroupStatus.StatusList.Count > 0 Then
                ' There will be overlapping ranges created
                Dim users_answer As DialogResult = CustomMessage.ShowMessageWithHelp("Delete all the existing ranges before loading the definition?",
                                                                                     "https://help.example/articles/save-and-load-range-definition",
                                                                                     "Ranges already exists on the spread sheet. ",
                                                                                     CType(14, MessageBoxIcon),
                                                                                     MessageBoxButtons.OK,
                                                                                     MessageBoxDefaultButton.Button1
                                                                                    )
                If users_answer = DialogResult.Abort Then
                    ' This will delete all ranges in the current sheet.
                    ' Yes I know the names could long and so do not show.
                    ' Yes, the FullName of the name has the sheet within it.
                    ' So lets find them all.
                    For Each crntName As Excel.Name In ActiveWrkSheet.Application.Names.Cast(Of Excel.Name)().ToList()
                        ' The sheet name is put in the same form used as the name prefix so that
                        ' the two can be compared.
                        Dim sheetNM = CheckSheetName(ActiveWrkSheet.Name)
                        ' The sheet part is everything before the first "__". A name without "__"
                        ' gives an empty sheet part, which matches no sheet.
                        Dim sSheet = Mid(crntName.Name(), 1, Math.Max(0, InStr(1, crntName.Name(), "__") - 1))
                        ' For the sheet "Q1 Data", the prefix is "Q1_Data": "Q1_Data__Qty" gives
                        ' "Q1_Data" and is cleared, while "Q1_Data_Old__Qty" gives "Q1_Data_Old"
                        ' and is kept.
                        If sheetNM = sSheet Then
                            rngThisRange = crntName.RefersToRange
                            ' Formats are stripped before the name is deleted, since afterwards
                            ' the cells can no longer be reached through the name.
                            rngThisRange.NumberFormat = ""
                            rngThisRange.FormatConditions.Delete() 'need to tidy this up
                            rngThisRange.Interior.ColorIndex = 0 'Delete the illegal interior range (can happen if user goes in and defines 2 ranges on top of each other)
                            rngThisRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.Constants.xlNone
                            rngThisRange.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.Constants.xlNone
                            rngThisRange.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.Constants.xlNone
                            rngThisRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.Constants.xlNone
                            ' use the full name as its special chars in the range _ISO__10
                            CurrentApplication.Names(crntName.Name).Delete()
                        End If
                    Next

                ElseIf users_answer = DialogResult.Retry Then
                    ' Loads over the existing names and returns straight away, so the load below
                    ' does not run a second time.
                    ReadFromDefFile(fileName, extendedAttributes)
                    Return True
                ElseIf users_answer = DialogResult.Cancel Then
                    Return False
                End If

            End If
            ' Reached after the clearing branch or when no ranges existed.
            ReadFromDefFile(fileName, extendedAttributes)
        End If 'file name ok

        ' A missing file is reported by ReadFromDefFile with a message, not through this return
        ' value.
        Return True
    End Function 'ReadFromDesignFileAllSheets

    ''' <summary>
    ''' Replaces spaces and hyphens with underscores and prefixes an underscore when the first
    ''' character is a digit; for example "3rd Qtr-A" becomes "_3rd_Qtr_A".
    ''' </summary>
    Private Function CheckSheetName(ByRef sSheetName As String) As String
        Dim sFixString As String
        Dim namSheet = sSheetName
        sFixString = Replace(namSheet, " ", "_")
        sFixString = Replace(sFixString, "-", "_")
        'Check first letter is not a number
        Dim sFirstString As String = sFixString.Substring(0, 1)
        If sFirstString >= "0" And sFirstString <= "9" Then
            sFixString = "_" & sFixString    'Add a underscore if is a number
        End If
        Return sFixString
    End Function 'CheckSheetName

    ''' <summary>
    ''' Loads the XML definitions and, for each one, adds a workbook name built from the active
    ''' sheet's prefix over the saved cells, then restores number format, alignment, the first
    ''' conditional format, colours and borders. Afterwards names are corrected, the status is
    ''' rebuilt and metadata formatting is reapplied with a template that keeps the loaded formats,
    ''' and the outcome is shown to the user.
    ''' </summary>
    Private Sub ReadFromDefFile(ByRef sFile As String, extenedAttributes As ExtendedRangeAttributes)
        Dim rngDefsDetail As RangeDefinitionsDetail
        Dim rngThisFormat As Excel.FormatCondition = Nothing
        Dim newName As String
        Dim rngNew As Excel.Range

        If Not String.IsNullOrWhiteSpace(sFile) AndAlso File.Exists(sFile) Then
            Try
                ' An unreadable file shows an error and leaves before any name has been added.
                rngDefsDetail = ObjectXMLSerializer(Of RangeDefinitionsDetail).Load(sFile)
            Catch ex As Exception
                CustomMessage.ShowMessage(String.Format("'{0}' is not a valid file.", sFile), "Invalid file...",
                                                MessageBoxIcon.Error,
                                                MessageBoxButtons.OK,
                                                MessageBoxDefaultButton.Button1
                                               )
                Exit Sub
            End Try
            Dim sSheetName As String
            For Each rngDef In rngDefsDetail.RangeDefinitions

                sSheetName = CheckSheetName(CurrentApplication.ActiveSheet.Name)

                ' Uses the same prefix form that SaveToRangeDefinition strips, so definitions
                ' saved on one sheet are bound to whichever sheet is active on load.
                newName = sSheetName & "__" & rngDef.Name

                Try
                    ' The stored ReferTo begins with "!", which Replace turns into a space that
                    ' Trim removes, so "!$B$2:$B$11" on the sheet "Q1 Data" gives "='Q1
                    ' Data'!$B$2:$B$11"; if the quoted form is refused, the unquoted form is
                    ' tried.
                    CurrentApplication.ActiveWorkbook.Names.Add(newName, "='" & CurrentApplication.ActiveSheet.Name & "'!" & Trim(Replace(rngDef.ReferTo, "!", " ")))
                Catch ex As Exception
                    Try
                        CurrentApplication.ActiveWorkbook.Names.Add(newName, "=" & CurrentApplication.ActiveSheet.Name & "!" & Trim(Replace(rngDef.ReferTo, "!", " ")))
                    Catch ex2 As Exception
                    End Try
                End Try

                rngNew = CurrentApplication.ActiveSheet.Range(newName)
                ' Reset for each definition so that a condition added for an earlier definition is
                ' not recoloured.
                rngThisFormat = Nothing
                With rngNew
                    ' All format steps share one Try, so the first failing step skips the rest of
                    ' them for this definition, while the borders below are still drawn.
                    Try
                        If Not String.IsNullOrWhiteSpace(rngDef.Format) Then
                            .NumberFormat = Trim(rngDef.Format)
                        End If
                        If Not String.IsNullOrWhiteSpace(rngDef.Alignment) Then
                            If rngDef.Alignment = -4131 Then 'xdAlignLeft
                                .HorizontalAlignment = Excel.Constants.xlLeft
                            ElseIf rngDef.Alignment = -4152 Then 'xdAlignRight
                                .HorizontalAlignment = Excel.Constants.xlRight
                            End If
                        End If
                        'Shifted this up a few lines to fix addition of format conditions to a range
                        If Not String.IsNullOrWhiteSpace(rngDef.Type) AndAlso Not String.IsNullOrWhiteSpace(rngDef.Formula1) Then
                            ' A conditional format is added only when both its type and formula
                            ' were saved.
                            rngThisFormat = .FormatConditions.Add(CShort(rngDef.Type), , rngDef.Formula1)
                        End If
                        ' Comparing with Nothing means a zero AlterColour counts as unset and is
                        ' not applied.
                        If Not rngDef.AlterColour = Nothing Then
                            If Not rngThisFormat Is Nothing Then
                                rngThisFormat.Interior.Color = rngDef.AlterColour
                            End If
                        End If
                        If Not .Interior Is Nothing Then
                            .Interior.Color = rngDef.RangeColour
                        End If
                    Catch ex As Exception
                    End Try
                End With

                'Now redo the borders !!
                If (rngDef.RangeColour <> -4142.0) Then
                    With rngNew
                        With .Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                            .Weight = Excel.XlBorderWeight.xlThin
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                        End With
                        With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                            .Weight = Excel.XlBorderWeight.xlThin
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                        End With
                        With .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                            .Weight = Excel.XlBorderWeight.xlThin
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                        End With
                        With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                            .Weight = Excel.XlBorderWeight.xlThin
                            .LineStyle = Excel.XlLineStyle.xlContinuous
                        End With
                    End With
                End If

            Next
            ' Names are corrected and the status is rebuilt before PropertyExists is used below,
            ' so the newly added ranges are found.
            CorrectRangeNames()
            RangeGroupStatus.ResetRangeStatus()
            RangeGroupStatus.SetRangesStatus()
            ' Turns headings and labels on but cell formats and both colour options off, so
            ' SetRangeFormat does not overwrite the number formats and colours just loaded.
            Dim addedCellTemplate = New ExtendedRangeAttributes()
            addedCellTemplate.CopyFrom(extenedAttributes)
            addedCellTemplate.AddHeaderLabels = True
            addedCellTemplate.AddColumnHeadings = True
            addedCellTemplate.AddCellFormat = False
            addedCellTemplate.ColumnColours.EnableRangeColour = False
            addedCellTemplate.ColumnColours.EnableAlternateRangeColour = False


            ' This will hide and show needed properties
            For Each exMeta In ExcelMetaData
                If RangeGroupStatus.PropertyExists(exMeta.PropertyName) Then
                    With exMeta
                        Dim rngUsed = GetExcelRange(.PropertyName)
                        ' Keep the alternative colouring
                        SetRangeFormat(rngUsed, exMeta, addedCellTemplate)
                    End With
                End If
            Next
            ' A file with no definitions still goes through correction and then shows the
            ' no-definitions message.
            If rngDefsDetail IsNot Nothing AndAlso rngDefsDetail.RangeDefinitions.Count > 0 Then
                CustomMessage.ShowMessage("Range definitions loaded successful.",
                                          "Load definition...",
                                          MessageBoxIcon.Information,
                                          MessageBoxButtons.OK,
                                          MessageBoxDefaultButton.Button1
                                          )
            Else
                CustomMessage.ShowMessage("No definition(s) found to load.",
                                          "Load definition...",
                                          MessageBoxIcon.Information,
                                          MessageBoxButtons.OK,
                                          MessageBoxDefaultButton.Button1
                                          )

            End If
        Else
            ' Shown both for a blank file name and for a path that does not exist.
            CustomMessage.ShowMessage(String.Format("'{0}' does not exist.", sFile),
                                      "Load definition...",
                                      MessageBoxIcon.Error,
                                      MessageBoxButtons.OK,
                                      MessageBoxDefaultButton.Button1
                                      )
        End If

    End Sub 'ReadFromDefFile

    ''' <summary>
    ''' Names the current selection for the field, formats it, marks the range as existing and
    ''' signals a design change, then returns the address and row count of the final range.
    ''' </summary>
    Public Overrides Function AddSelectedRangeToSpreadsheet(excelRangeMetaData As ExcelMetaDataField, rowsToAdd As Integer, defaultExtendedAttributes As ExtendedRangeAttributes) As RangeDetailsDTO
        Dim addedCellTemplate = New ExtendedRangeAttributes()
        addedCellTemplate.CopyFrom(defaultExtendedAttributes)
        Dim exBasicData = excelRangeMetaData.ExcelData

        Dim addedScale As Excel.Range = AddSelectedRange(RangeNames.FullRangeName(excelRangeMetaData), excelRangeMetaData, rowsToAdd, defaultExtendedAttributes, GetToolTip(excelRangeMetaData))
        RangeGroupStatus.SetRangeExists(exBasicData)
        DesignChanged()
        Return New RangeDetailsDTO() With {.Address = addedScale.Address, .RowCount = addedScale.Rows.Count}
    End Function 'AddSelectedRangeToSpreadsheet

    ''' <summary>
    ''' Returns the description of the first group heading whose ID equals the field's display
    ''' group, or the display group value itself when no heading matches.
    ''' </summary>
    Private Function GetToolTip(excelRangeMetaData As ExcelMetaDataField) As String
        Dim found As Boolean
        'Update the tooltip
        Dim groupDesc = String.Empty

        Dim exBasicData = excelRangeMetaData.ExcelData
        For Each groupLine In ExcelMetaData.ExcelGroupHeadingsList
            If groupLine.ID = exBasicData.DisplayGroup Then
                groupDesc = groupLine.Description
                found = True
                Exit For
            End If
        Next
        If Not found Then
            groupDesc = excelRangeMetaData.ExcelData.DisplayGroup

        End If
        Return groupDesc
    End Function

    ''' <summary>
    ''' Renames an existing application name to the full range name built from rangeNameToUse.
    ''' </summary>
    Protected Overrides Sub UpdateRangeName(sheetNameToUse As String, currentRangeName As String, rangeNameToUse As String)
        CurrentApplication.Names(currentRangeName).Name = RangeNames.FullRangeName(rangeNameToUse)
    End Sub 'UpdateRangeName


    ''' <summary>
    ''' The selection must be a single column. For a non-header field with rowsToAdd above zero it
    ''' is resized from its top-left cell, so selecting B5 with rowsToAdd 10 gives B5:B14, while a
    ''' header field must end up one row tall. The name is assigned only after these checks, so a
    ''' rejected selection creates no name.
    ''' </summary>
    Private Function AddSelectedRange(rangeName As String, excelRangeMetaData As ExcelMetaDataField, rowsToAdd As Integer, defaultExtendedAttributes As ExtendedRangeAttributes, toolTipTitle As String) As Excel.Range
        Dim rngSelected As Excel.Range = CurrentApplication.Selection
        Dim exBasicData = excelRangeMetaData.ExcelData
        ' Make a copy of the extended attributes
        Dim addedCellTemplate = New ExtendedRangeAttributes()
        addedCellTemplate.CopyFrom(defaultExtendedAttributes)

        If rngSelected.Columns.Count > 1 Then
            Throw New SheetValidationException("Only one column should be selected")
        End If

        If rowsToAdd > 0 And exBasicData.HeaderDetailIndicator <> HeadDetailInd.Header Then
            ' Resize with only a row count keeps the column count, which is one here.
            rngSelected = rngSelected.Resize(rowsToAdd)
        End If

        Dim nRows As Integer = rngSelected.Rows.Count
        If exBasicData.HeaderDetailIndicator = HeadDetailInd.Header And nRows > 1 Then
            Throw New SheetValidationException("Only one row should be selected for header type ranges")
        End If

        rngSelected.Name = rangeName
        SetRangeFormat(rngSelected, excelRangeMetaData, addedCellTemplate)
        Return rngSelected
    End Function
    ''' <summary>
    ''' Applies type-based number format and alignment when cell formats are on, data validation by
    ''' type when validation is on, and an input title and message when tooltips are on. It then
    ''' records Excel's list and decimal separators in the attributes and hands over to FormatRange
    ''' for headings, colours and borders.
    ''' </summary>
    Private Sub SetRangeFormat(rngSelected As Excel.Range, excelRangeMetaData As ExcelMetaDataField, extendedAttributes As ExtendedRangeAttributes)

        Dim currRangeName As String
        Dim rowsCount As Integer
        Dim sToolTip As String
        Dim lString As String
        ' Reads the text of the range's name, so the range must already be named, which
        ' AddSelectedRange does just before calling this.
        currRangeName = rngSelected.Name.Name
        rowsCount = rngSelected.Rows.Count

        ' Get the property XML from the export dtoType process.
        Dim exBasicData = excelRangeMetaData.ExcelData
        ' do the screen formats
        'If the user has chosen the "Cell entry display requirements then add these
        '(Should be able to add in the rest of the validation validations)
        If extendedAttributes.AddCellFormat Then 'Edited to include E.G. For numbers, maybe add for dates, integers and decimals??
            Select Case excelRangeMetaData.PropertyType
                Case PropertyType.Date
                    rngSelected.NumberFormat = DateFormat()
                    rngSelected.HorizontalAlignment = Excel.Constants.xlLeft
                Case PropertyType.Integer, PropertyType.Decimal
                    If exBasicData.DecimalPlaces = 0 Then
                        ' For a DecimalPlaces of 2, the other branch builds "0.00_ ;-0.00"; the "_
                        ' " part leaves the width of one space after positive numbers.
                        rngSelected.NumberFormat = "0_ ;" & "-0"
                    Else
                        lString = New String("0"c, exBasicData.DecimalPlaces)
                        rngSelected.NumberFormat = "0." & lString & "_ ;" & "-0." & lString
                    End If
                    rngSelected.HorizontalAlignment = Excel.Constants.xlRight
                Case PropertyType.String
                    ' "@" is Excel's text format, so entries such as "007" stay as typed.
                    rngSelected.NumberFormat = "@"
                    rngSelected.HorizontalAlignment = Excel.Constants.xlLeft
                Case PropertyType.Array, PropertyType.Integer
                    'To be filled in later
                    rngSelected.NumberFormat = "0"
                    rngSelected.HorizontalAlignment = Excel.Constants.xlRight
            End Select
        End If


        With rngSelected.Validation
            ' Only the first matching branch runs. String limits apply only when Length is not
            ' zero, so a Length of 20 allows at most 20 characters. The tooltip-only branch adds
            ' input-only validation so that a validation object exists for the title and message
            ' set below.
            If extendedAttributes.AddValidation And excelRangeMetaData.PropertyType = PropertyType.String And excelRangeMetaData.Length <> 0 Then
                'should cope when a range is bigger than the maximum allowed by another excel range
                Const sMessagePostFix As String = " cannot have more than "
                AddValidation(rngSelected.Validation, Excel.XlDVType.xlValidateTextLength, Excel.XlFormatConditionOperator.xlLessEqual, excelRangeMetaData.Length, currRangeName & sMessagePostFix & CStr(excelRangeMetaData.Length), "Input data error")
            ElseIf extendedAttributes.AddValidation And excelRangeMetaData.PropertyType = PropertyType.Decimal Then
                AddValidation(rngSelected.Validation, Excel.XlDVType.xlValidateDecimal, Excel.XlFormatConditionOperator.xlGreater, "-9999999999", currRangeName & " can only have numbers entered", "Input data error")
            ElseIf extendedAttributes.AddValidation And excelRangeMetaData.PropertyType = PropertyType.Integer Then
                AddValidation(rngSelected.Validation, Excel.XlDVType.xlValidateWholeNumber, Excel.XlFormatConditionOperator.xlGreater, "-9999999999", currRangeName & " can only have integers entered", "Input data error")
            ElseIf extendedAttributes.AddValidation And excelRangeMetaData.PropertyType = PropertyType.Date Then
                ' The date rule accepts dates after the first of January 1900 and stops entry
                ' otherwise.
                AddValidation(rngSelected.Validation, Excel.XlDVType.xlValidateDate, Excel.XlFormatConditionOperator.xlGreater, "1900-01-01", currRangeName & " can only have dates entered", "Input data error")
            ElseIf extendedAttributes.AddToolTips Then
                AddValidation(rngSelected.Validation, Excel.XlDVType.xlValidateInputOnly, Nothing, 0, "", "")
            End If
            If extendedAttributes.AddToolTips Then
                Try

                    .InputTitle = GetToolTip(excelRangeMetaData)

                    ' The message is the field description, then an optional download-only line,
                    ' then a hint that depends on the type.
                    sToolTip = excelRangeMetaData.Description & vbLf
                    If excelRangeMetaData.IsDownloadOnly Or excelRangeMetaData.ExcelData.SpecialProperties.HasFlag(ExcelSpecialProperties.IsDownloadOnly) Then
                        sToolTip = sToolTip & "Download Only" & vbLf
                    End If

                    Select Case excelRangeMetaData.PropertyType
                        Case PropertyType.Date
                            .InputMessage = sToolTip & "Enter a date in dd/mm/yyyy format"
                        Case PropertyType.Decimal, PropertyType.Integer
                            If exBasicData.IsPercentageProperty Then
                                .InputMessage = sToolTip & "Enter a percentage"
                            Else
                                .InputMessage = sToolTip & "Enter a number"
                            End If
                        Case PropertyType.String
                            ' The length hint is added only when the field has a length limit.
                            .InputMessage = sToolTip & If(excelRangeMetaData.Length = 0, String.Empty, "Enter up to " & CStr(excelRangeMetaData.Length) & " characters")
                        Case PropertyType.Integer
                            .InputMessage = sToolTip & "Enter an integer"
                    End Select

                Catch ex As Exception
                    ' A failure while setting the tooltip is reported through the handler with 1
                    ' instead of being thrown, so formatting carries on.
                    If RangeAddTooltipErrorHandler IsNot Nothing Then
                        RangeAddTooltipErrorHandler.Invoke(1)
                    End If
                End Try
            End If
        End With
        ' now do the cell formatting
        Dim addColumnHeadings As Boolean = extendedAttributes.AddColumnHeadings
        Dim addHeaderLabels As Boolean = extendedAttributes.AddHeaderLabels
        With extendedAttributes
            SetRangeHeading(excelRangeMetaData, addColumnHeadings, addHeaderLabels, rowsCount)
            ' Taken from Excel's international settings; FormatRange uses the list separator to
            ' build the banding formula, which needs ";" in locales where "," is the decimal
            ' separator.
            .ListSeparator = CurrentApplication.International(Excel.XlApplicationInternational.xlListSeparator)
            .DecimalSeparator = CurrentApplication.International(Excel.XlApplicationInternational.xlDecimalSeparator)
        End With
        FormatRange(rngSelected, excelRangeMetaData, extendedAttributes, addColumnHeadings, addHeaderLabels)
    End Sub

    ''' <summary>
    ''' Writes a heading above the range or a label to its left, colours and borders the cells, adds
    ''' alternate-row banding through a conditional format, forces the column width and draws a
    ''' bottom line, each only when its attribute asks for it. Any failure is rethrown as a plain
    ''' Exception whose message starts with "Error setting format ".
    ''' </summary>
    Public Sub FormatRange(rangeArea As Excel.Range, excelMetaDataField As ExcelMetaDataField, extendedAttributes As ExtendedRangeAttributes, ByRef addColumnHeadings As Boolean, ByRef addHeaderLabels As Boolean)

        Try
            ' Allow external to determine our hod we do the ranges,
            ' Set the header range
            Dim btHeading As Boolean = addColumnHeadings
            Dim btHeadLabel As Boolean = addHeaderLabels
            ' Headings take precedence; a label is written only when headings are off.
            If btHeading Then
                Try
                    ' The cell just above the range's first cell; only the COM error with this
                    ' code is swallowed, and any other error reaches the outer wrapper.
                    Dim addedCell As Excel.Range = rangeArea(1).Offset(-1)
                    addedCell.Value = excelMetaDataField.ExcelData.RangeHeading
                    addedCell.EntireColumn.AutoFit()
                    SetHeaderRangeFormat(addedCell, extendedAttributes)

                Catch comException As Runtime.InteropServices.COMException
                    If comException.ErrorCode <> -2146827284L Then
                        Throw
                    End If
                Catch generaEx As Exception
                    Throw
                End Try

            ' sets the labels to the left of the data range (This should be abstracted out as well)
            ElseIf btHeadLabel Then
                Try
                    ' The label goes into the cells one column to the left of the range.
                    rangeArea.Offset(RowOffset:=0, ColumnOffset:=-1).Value = excelMetaDataField.ExcelData.RangeHeading
                Catch comException As Runtime.InteropServices.COMException
                    If comException.ErrorCode <> -2146827284L Then
                        Throw
                    End If
                Catch generalEx As Exception
                    Throw
                End Try
            End If

            With extendedAttributes.ColumnColours
                ' White counts as no colour; ColorTranslator.ToOle turns the .NET colour into the
                ' value Excel stores.
                If .EnableRangeColour And .ColumnColour <> Color.White Then
                    ' Set the area format
                    rangeArea.Interior.Color = ColorTranslator.ToOle(.ColumnColour)
                    If Not extendedAttributes.DoNotAddBoxLinesIfColoured Then
                        'Added format commands to add a border to each cell to make it easier to identify which area is synchronised with Sage if coloured
                        Try
                            With rangeArea.Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                                .Weight = Excel.XlBorderWeight.xlThin
                                .LineStyle = Excel.XlLineStyle.xlContinuous
                            End With
                            With rangeArea.Borders(Excel.XlBordersIndex.xlEdgeRight)
                                .Weight = Excel.XlBorderWeight.xlThin
                                .LineStyle = Excel.XlLineStyle.xlContinuous
                            End With
                            With rangeArea.Borders(Excel.XlBordersIndex.xlEdgeLeft)
                                .Weight = Excel.XlBorderWeight.xlThin
                                .LineStyle = Excel.XlLineStyle.xlContinuous
                            End With
                        Catch ex As Exception
                            ' Do not need the borders.
                        End Try
                    End If
                End If

                ' Banding needs the option on, an alternate colour that differs from the main one
                ' and more than one row. With "," as the list separator, the rule becomes
                ' "=MOD(ROW(), 2)=0", which colours cells on even worksheet rows.
                If .EnableAlternateRangeColour And .AlternateColumnColour <> .ColumnColour And Not rangeArea.Rows.Count = 1 Then
                    Dim rule As String = "=MOD(ROW()" & extendedAttributes.ListSeparator & " 2)=0"
                    ' If adding the condition fails, the conditions are cleared cell by cell and
                    ' the add is tried once more; a second failure reaches the outer wrapper.
                    Try
                        rangeArea.FormatConditions.Add(Type:=Excel.XlFormatConditionType.xlExpression, Formula1:=rule)
                    Catch ex As Exception
                        'Too many condotional formatting conditions
                        'Lets overide the previous ones
                        For theRow = 1 To rangeArea.Rows.Count
                            ' On a one-column range, the index picks the theRow-th cell.
                            Dim crntRow As Excel.Range = rangeArea(theRow)
                            If crntRow.FormatConditions.Count > 0 Then
                                crntRow.FormatConditions.Delete()
                            End If
                        Next

                        ' Changed from xlExpression, MOD(ROW(),2) =0
                        rangeArea.FormatConditions.Add(Type:=Excel.XlFormatConditionType.xlExpression, Formula1:=rule)
                    End Try

                    rangeArea.FormatConditions(1).Interior.Color = ColorTranslator.ToOle(.AlternateColumnColour)
                End If

            End With


            ' Column Width should be set also
            If extendedAttributes.SetForceColumnWidth <> -1 Then
                rangeArea.EntireColumn.ColumnWidth = extendedAttributes.SetForceColumnWidth
            End If

            ' Handle line at bottom areas
            If extendedAttributes.AddLineAtBottomOfRange Then
                With rangeArea.Borders(Excel.XlBordersIndex.xlEdgeBottom)
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                End With
            End If

        Catch ex As Exception

            Throw New Exception("Error setting format " & ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Formats are removed only when SpreadsheetIO accepts the name as a range, from the cells the
    ''' workbook name refers to, on whichever sheet they are. The workbook name is always deleted,
    ''' and a failure to delete it is ignored.
    ''' </summary>
    Public Overrides Sub DeleteRange(rangeName As String, extendedAttributes As ExtendedRangeAttributes)
        If SpreadsheetIO.IsValidRange(rangeName) Then
            Dim rngThisRange As Excel.Range = Nothing
            Try
                rngThisRange = ActiveWrkBook.Names.Item(rangeName).RefersToRange
            Catch ex As Exception
            End Try
            ' We need to handle the first row in a different way
            ' As the hdr ranges are single cells and they are combined
            If extendedAttributes IsNot Nothing AndAlso (extendedAttributes.ColumnColours.EnableRangeColour And extendedAttributes.AddColumnHeadings) AndAlso rngThisRange.Rows.Count > 1 Then
                rngThisRange.Cells(0, 1) = ""
                rngThisRange.Cells(0, 1).Interior.ColorIndex = Excel.Constants.xlNone

                RestoreStandardFormat(rngThisRange.Cells(0, 1))
            End If
            ' Delete the Data validation
            Try
                ' Each removal has its own Try, so a missing validation or condition does not stop
                ' the others.
                rngThisRange.Validation.Delete()
            Catch ex As Exception
            End Try

            Try
                ' Only the first conditional format is removed.
                rngThisRange.FormatConditions(1).Delete()
            Catch ex As Exception
            End Try

            'The following code reinstated to make sure cells loose all their formats when range is deleted
            If (extendedAttributes IsNot Nothing) Then
                'If user wants to delete number formats on ranges.
                If (extendedAttributes.AddCellFormat) Then rngThisRange.NumberFormat = ""
                If (extendedAttributes.ColumnColours.EnableRangeColour) Then
                    RestoreStandardFormat(rngThisRange)
                End If
            End If

        End If

        Try
            ' Attempted whether or not SpreadsheetIO accepted the name.
            CurrentApplication.Names(rangeName).Delete()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the five border edges to no line and removes the interior fill; an error stops the
    ''' remaining steps and is swallowed, so formats can be left partly removed.
    ''' </summary>
    Private Sub RestoreStandardFormat(ByRef rngSelected As Excel.Range)
        'Blank the colours and add normal borders
        'All these cells need is a standard 1 pixel border and no fill
        Try
            With rngSelected
                With .Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                    .Weight = Excel.XlBorderWeight.xlHairline
                    .LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With
                With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                    .Weight = Excel.XlBorderWeight.xlHairline
                    .LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With
                With .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                    .Weight = Excel.XlBorderWeight.xlHairline
                    .LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With
                With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                    .Weight = Excel.XlBorderWeight.xlHairline
                    .LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With
                With .Borders(Excel.XlBordersIndex.xlEdgeTop)
                    .Weight = Excel.XlBorderWeight.xlHairline
                    .LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With
                .Interior.ColorIndex = Excel.Constants.xlNone
            End With
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Maps Excel's date-order setting: 0 gives month first, 1 day first, 2 year first, and any
    ''' other value falls back to day first. SetRangeFormat uses the result for date fields.
    ''' </summary>
    Public Overrides Function DateFormat() As String
        ' Use the windows locale to determine the
        ' currently selected international date settings.
        Dim crntDF = CurrentApplication.International(Excel.XlApplicationInternational.xlDateOrder).ToString
        If crntDF = CStr(0) Then
            Return "mm/dd/yyyy"
        ElseIf crntDF = CStr(1) Then
            Return "dd/mm/yyyy"
        ElseIf crntDF = CStr(2) Then
            Return "yyyy/mm/dd"
        Else
            Return "dd/mm/yyyy"
        End If
    End Function
    ''' <summary>
    ''' Applies bold, the heading colour unless it is white, a border with a thick double bottom
    ''' edge and thin other edges, and wrapping, each controlled by its own attribute.
    ''' </summary>
    Private Sub SetHeaderRangeFormat(ByRef rng As Excel.Range, extendedAttributes As ExtendedRangeAttributes)
        With rng
            If extendedAttributes.BoldRangeHeadings Then
                .Font.Bold = True
            End If
            If extendedAttributes.ColumnColours.HeadingColour <> Color.White Then
                .Interior.Color = ColorTranslator.ToOle(extendedAttributes.ColumnColours.HeadingColour)
            End If
            If extendedAttributes.AddHeadingsBorder Then
                With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                    .LineStyle = Excel.XlLineStyle.xlDouble
                    .Weight = Excel.XlBorderWeight.xlThick
                End With
                With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                End With
                With .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                End With
                With .Borders(Excel.XlBordersIndex.xlEdgeTop)
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                End With
            End If
            If extendedAttributes.WrapHeaderText Then
                rng.WrapText = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds the validation; if that fails, the existing validation is deleted and the add is tried
    ''' once more. A second failure is reported through the tooltip handler for input-only
    ''' validation, or the validation handler otherwise, and makes the result False. The error
    ''' message and title are set in every case.
    ''' </summary>
    Private Function AddValidation(xlValidation As Excel.Validation, xldvType As Excel.XlDVType, xlConditionalOperator As Excel.XlFormatConditionOperator, compareValue As Object, errorMessage As String, errorTitle As String) As Boolean
        Dim rVal As Boolean = True
        With xlValidation
            Try
                If xldvType = Excel.XlDVType.xlValidateInputOnly Then
                    .Add(xldvType)
                Else
                    .Add(xldvType, Excel.XlDVAlertStyle.xlValidAlertStop, xlConditionalOperator, compareValue)
                End If
            Catch ex As Exception
                ' Delete clears whatever validation the cells already have before the retry.
                .Delete()
                Try
                    If xldvType = Excel.XlDVType.xlValidateInputOnly Then
                        .Add(xldvType)
                    Else
                        .Add(xldvType, Excel.XlDVAlertStyle.xlValidAlertStop, xlConditionalOperator, compareValue)
                    End If
                Catch ex2 As Exception
                    If xldvType = Excel.XlDVType.xlValidateInputOnly Then
                        If RangeAddTooltipErrorHandler IsNot Nothing Then
                            RangeAddTooltipErrorHandler.Invoke(1)
                        End If
                    Else
                        If RangeAddValidationErrorHandler IsNot Nothing Then
                            RangeAddValidationErrorHandler.Invoke()
                        End If
                    End If
                    rVal = False
                End Try
            End Try
            .ErrorMessage = errorMessage
            .ErrorTitle = errorTitle
        End With
        Return rVal
    End Function


    ''' <summary>
    ''' Alerts are off so that SaveCopyAs does not prompt when the target file exists; SaveCopyAs
    ''' writes the copy while the open workbook keeps its own name and path.
    ''' </summary>
    Public Overrides Sub CopyWorkbook(fullPath As String)

        CurrentApplication.DisplayAlerts = False
        ActiveWrkBook.SaveCopyAs(fullPath)
        CurrentApplication.DisplayAlerts = True
    End Sub

    Protected Overrides Function GetFileExtention() As String

        ' ".xlsx" is returned when the version test passes, otherwise ".xls".
        If IsExcel2007OrAbove() Then
            ' If excel 2007 the save it as xlsx
            Return ".xlsx"
        End If


        Return ".xls"
    End Function

    Private Function IsExcel2007OrAbove() As Boolean
        Return CurrentApplication.Version >= "12"
    End Function

    ''' <summary>
    ''' Single-row ranges that can be headers are left as they are. Multi-row or detail ranges lose
    ''' their formats, are resized from the same top-left cell, removed, reselected and added again,
    ''' so B2:B11 with a newSize of 20 becomes B2:B21.
    ''' </summary>
    Protected Overrides Sub ResizeDetailRange(excelMeta As ExcelMetaDataField, newSize As Integer, extendedAttributes As ExtendedRangeAttributes)
        ' Get the excel range
        With excelMeta
            Dim currentRange = GetExcelRange(.PropertyName)

            If currentRange.Rows.Count <= 1 AndAlso .ExcelData.CanBeHeader Then
                Return
            End If
            If currentRange.Rows.Count > 1 OrElse .ExcelData.HeaderDetailIndicator = HeadDetailInd.Detail Then
                RestoreStandardFormat(currentRange)
                ' The resized range is computed before the name is deleted, while the name can
                ' still be resolved.
                currentRange = currentRange.Resize(newSize)

                DeleteRangeFromSpreadsheet(.PropertyName, extendedAttributes)
                ' AddSelectedRangeToSpreadsheet works on the current selection, so the resized
                ' range has to be selected first.
                currentRange.Select()
                AddSelectedRangeToSpreadsheet(excelMeta, newSize, extendedAttributes)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The offset is the 1-based index of a cell within the multi-line range, and that cell's
    ''' entire row is selected; nothing happens when there is no such range.
    ''' </summary>
    Public Overrides Sub SelectLineOnSheet(offset As Integer)
        Dim pn = RangeGroupStatus.GetMultiLinePresentRange()
        If pn IsNot Nothing Then
            GetExcelRange(pn)(offset).EntireRow.Select()
        End If
    End Sub

    ''' <summary>
    ''' Selects the property's range and returns its row count and address, or Nothing when the
    ''' property has no range.
    ''' </summary>
    Public Overrides Function SelectRange(propertyName As PropertyName) As RangeDetailsDTO
        If RangeGroupStatus.PropertyExists(propertyName) Then
            Dim rng = GetExcelRange(propertyName)
            rng.Select()
            Return New RangeDetailsDTO() With
                   {
                       .RowCount = rng.Rows.Count,
                       .Address = rng.Address()
                   }
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts every row of the worksheet grid, not only the rows holding data.
    ''' </summary>
    Public Overrides Function ActiveSheetTotalRows() As Integer
        Return ActiveWrkSheet.Rows.Count
    End Function

    ''' <summary>
    ''' An Add that fails, for example because the property already exists, is ignored; the value is
    ''' then set to True either way and the browse flag is raised.
    ''' </summary>
    Public Overrides Sub AddMarkerToWorkbook(marker As String)
        Dim docProps As Object
        docProps = CurrentApplication.ActiveWorkbook.CustomDocumentProperties
        Try
            docProps.Add(Name:=marker, LinkToContent:=False, Type:=2, Value:=True)
        Catch ex As Exception
        End Try
        CurrentApplication.ActiveWorkbook.CustomDocumentProperties(marker) = True
        InternalIsBrowsePresent = True


    End Sub

    ''' <summary>
    ''' The property is set to False rather than removed, which IsMarkerAdded reads as absent.
    ''' </summary>
    Public Overrides Sub DeleteMarkerFromWorkbook(marker As String)

        Try
            CurrentApplication.ActiveWorkbook.CustomDocumentProperties(marker) = False
        Catch ex As Exception
        End Try
        InternalIsBrowsePresent = False
    End Sub

    ''' <summary>
    ''' True only when a property with this name holds "YES" or "TRUE" in any case; a Boolean True
    ''' prints as "True", which upper-cases to "TRUE" and matches.
    ''' </summary>
    Public Overrides Function IsMarkerAdded(component As String) As Boolean

        If (From docProp As Office.DocumentProperty In CType(CurrentApplication.ActiveWorkbook.CustomDocumentProperties, IEnumerable)
            Where docProp.Name = component AndAlso (docProp.Value.ToString().ToUpper = "YES" Or docProp.Value.ToString().ToUpper = "TRUE")).Any Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' ClearContents removes values and formulas from the whole row of the active cell and keeps
    ''' its formatting.
    ''' </summary>
    Public Overrides Sub ClearCurrentRow()
        CurrentApplication.Rows(CurrentApplication.ActiveCell.Row).clearcontents
    End Sub

    ''' <summary>
    ''' With B1 active, rows = -1 gives 1 + -1 = 0, which is below 1, so the method returns False
    ''' and the selection stays where it is.
    ''' </summary>
    Protected Overrides Function MoveCellDirection(rows As Integer, columns As Integer) As Boolean
        If rows < 0 AndAlso CurrentApplication.ActiveCell.Row + rows < 1 Then
            Return False
        End If
        If columns < 0 AndAlso CurrentApplication.ActiveCell.Column + columns < 1 Then
            Return False
        End If

        ' Negative values move up or left; a move before row 1 or column A returns False.
        CurrentApplication.ActiveCell.Offset(rows, columns).Select()
        Return True
    End Function

    ''' <summary>
    ''' If Interactive is already off, the method reports no edit. Otherwise it probes by switching
    ''' Interactive off: Excel refuses while a cell is being edited, which is reported as True, and
    ''' when the switch succeeds Interactive is turned back on and False is returned.
    ''' </summary>
    Public Overrides Function IsEditing() As Boolean
        If CurrentApplication.Interactive = False Then
            Return False
        End If
        'Others do modeless edit the cell
        'we test if we are in modal edit or not.

        Try
            CurrentApplication.Interactive = False
        Catch ex As Exception
            Return True
        End Try

        CurrentApplication.Interactive = True
        Return False
    End Function

    ''' <summary>
    ''' Finds the sheet to insert after, by name, and any worksheet that already has the target
    ''' name. A clash prompts the user: a No answer returns False, and any other answer deletes the
    ''' existing sheet with alerts off. The new sheet is then added after the found sheet, or at the
    ''' default position when none was given or found, named and activated.
    ''' </summary>
    Public Overrides Function CreateWorksheet(afterWorksheet As String, worksheetName As String) As Boolean
        'Create a worksheet
        Dim afterWorksheetResult As Excel.Worksheet = Nothing
        Dim worksheetNameResult As Excel.Worksheet = Nothing

        Try
            If Not String.IsNullOrWhiteSpace(afterWorksheet) Then
                afterWorksheetResult = (From w In ActiveWrkBook.Sheets.OfType(Of Excel.Worksheet)() Where w.Name = afterWorksheet).FirstOrDefault()
            End If
            For Each sht As Excel.Worksheet In ActiveWrkBook.Worksheets
                If sht.Name = worksheetName Then
                    worksheetNameResult = sht
                    'If worksheet name already exists
                    Exit For
                End If
            Next

            ' Only a No answer stops the method; any other answer goes on to delete the existing
            ' sheet.
            If worksheetNameResult IsNot Nothing Then
                'We are going to delete the sheet but clarify this with the user first
                If CustomMessage.ShowMessage(String.Format("'{0}' already exists. Would like to delete it?", worksheetName), MessageBoxWindowButtons.YesNo) = MessageBoxWindowResult.No Then
                    ' User does not want to delete it
                    Return False
                End If

                'Delete the sheet
                Try
                    CurrentApplication.ActiveWorkbook.Application.DisplayAlerts = False
                    worksheetNameResult.Delete()
                Catch ex As Exception
                Finally
                    ' Alerts are turned back on in Finally, even when the delete throws.
                    CurrentApplication.ActiveWorkbook.Application.DisplayAlerts = True
                End Try
            End If

            If afterWorksheetResult IsNot Nothing Then
                worksheetNameResult = ActiveWrkBook.Sheets.Add(After:=afterWorksheetResult)
            Else
                worksheetNameResult = ActiveWrkBook.Sheets.Add()
            End If

            worksheetNameResult.Name = worksheetName
            worksheetNameResult.Activate()
        Catch ex As Exception
            Throw
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Only the CR+LF pairs of ControlChars.NewLine become spaces, so "Saved" &amp; NewLine &amp;
    ''' "3 ranges" shows as "Saved 3 ranges".
    ''' </summary>
    Public Overrides Sub ShowMessage(message As String)
        CurrentApplication.DisplayStatusBar = True
        CurrentApplication.StatusBar = message.Replace(ControlChars.NewLine, " ")
    End Sub

End Class
End Namespace
