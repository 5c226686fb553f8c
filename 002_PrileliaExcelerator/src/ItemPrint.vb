' Runs a print flow through delegates supplied by the caller. It asks for a layout, then gathers
' items from the sheet selection or, failing that, from every value on the sheet. Several items go
' to a selection browser, while a single item needs a Yes/No confirmation. The chosen items and a
' file name prefix are then passed to printOrders, and the outcome is reported to the user by
' message. The overridable IsReport property decides whether the prefix is marked with "#".
Imports Prilelia.Wpf
Imports Prilelia.Wpf.Enums
Namespace Prilelia.Excelerator
Public Class ItemPrint

    Public Sub New()
        ' Items are not reports by default, so their prefix gets the "#" mark.
        IsReport = False
    End Sub

    Public Sub PrintItems(ByVal layoutBrowse As Func(Of (Boolean, String)), ByVal getItemsSelectedOnSheet As Func(Of List(Of String)),
                          ByVal getAllValuesOnSheet As Func(Of List(Of String)), ByVal browseSelection As Func(Of List(Of String), Boolean, (Boolean, List(Of String))),
                          printOrders As Func(Of List(Of String), String, Boolean), itemName As String, defaultLayout As String)
        Dim broseSuccess As Boolean
        Dim layoutPreference As String
        Dim fileNamePrefix As String
        Dim layoutResult As (Boolean, String) = layoutBrowse.Invoke
        broseSuccess = layoutResult.Item1
        layoutPreference = layoutResult.Item2
        Dim selectionExists As Boolean = False
        Dim itemList As New List(Of String)
        ' If the layout browse is cancelled, the method ends without any message.
        If broseSuccess Then
            Dim selectedItems = getItemsSelectedOnSheet.Invoke()
            ' An empty or missing selection falls back to all sheet values. selectionExists
            ' records which source was used, so the wording of the prompts can differ.
            If selectedItems Is Nothing OrElse selectedItems.Count = 0 Then
                selectedItems = getAllValuesOnSheet.Invoke
            Else
                selectionExists = True
            End If
            If selectedItems IsNot Nothing AndAlso selectedItems.Count > 1 Then
                ' Item1 False means the user cancelled the browser. Otherwise Item2 becomes the
                ' list to print.
                Dim resultSelctionItems As (Boolean, List(Of String)) = browseSelection.Invoke(selectedItems, selectionExists)
                If Not resultSelctionItems.Item1 Then
                    Exit Sub
                Else
                    itemList = resultSelctionItems.Item2
                End If
            ElseIf selectedItems IsNot Nothing AndAlso selectedItems.Count = 1 Then
                Dim questionAboutPrint As String
                If selectionExists Then
                    questionAboutPrint = $"You have selected {selectedItems.Item(0)} to print. Continue?"
                Else
                    questionAboutPrint = $"Are you sure you want to print {selectedItems.Item(0)}?"
                End If

                Dim m As New Prilelia.Wpf.ViewModels.MessageBoxViewModel With {.Caption = "Confirmation...",
                                                                       .Header = questionAboutPrint,
                                                                       .HeaderIcon = MessageBoxWindowIcons.Confirmation,
                                                                       .Description = "Please save any changes before printing. ",
                                                                       .Buttons = MessageBoxWindowButtons.YesNo}
                Dim f As New Prilelia.Wpf.PrileliaDialog(m)
                f.ShowDialog()
                ' Any answer other than Yes cancels printing.
                If m.Result <> MessageBoxWindowResult.Yes Then
                    Exit Sub
                Else
                    itemList = selectedItems
                End If
            End If
            ' The list is still empty here when the sheet gave no items or the browser returned
            ' none, and the user is then asked to download data.
            If itemList.Count > 0 Then
                ' A blank layout preference falls back to the default. For example, with
                ' preference "" and default "Standard", a non-report prints with prefix
                ' "#Standard".
                fileNamePrefix = If(String.IsNullOrWhiteSpace(layoutPreference), defaultLayout, layoutPreference)
                If Not IsReport Then fileNamePrefix = "#" & If(fileNamePrefix, defaultLayout)
                Try
                    ' The success message appears only when printOrders returns True. Exceptions
                    ' are shown in an error message box instead of being passed on.
                    If printOrders.Invoke(itemList, fileNamePrefix) Then
                        CustomMessage.ShowMessage("Report generated")
                    End If
                Catch ex As Exception
                    CustomMessage.ShowMessage(ex.Message, "Error on print...", MessageBoxIcon.Error)
                End Try
            Else
                CustomMessage.ShowMessage("Please download data(s) to print.", "download...", MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private _IsReport As Boolean
    ''' <summary>
    ''' Subclasses override this to print without the "#" prefix.
    ''' </summary>
    Protected Overridable Property IsReport As Boolean
        Get
            Return _IsReport
        End Get
        Set(ByVal value As Boolean)
            _IsReport = value
        End Set
    End Property

End Class
End Namespace
