' Code-behind for a drop-down menu of MenuOption items shown in a list. Picking an item either
' flips its IsActive flag, for check-box options, or closes the drop-down and runs the option's
' OnSelected callback. Check-box clicks run the callback directly. After each callback the list
' selection is cleared, so the same item can be picked again, while a guard flag keeps that
' clearing from re-entering the handler. When the template is applied, accent colours are built
' from the AccentColorBrush resource.
Imports Prilelia.Excelerator.Shared.UserControls.Helper
Imports Prilelia.Excelerator.Shared.UserControls.Helper.MenuOption
Imports Prilelia.Excelerator.UI.Common.UserControls
Imports Prilelia.Wpf

Namespace Prilelia.Excelerator.Shared.UserControls
	Public Class DesignerTreeViewControl
#Region "Member Vars"

		''' <summary>
		''' Set only while InvokeMethod clears the selection, because clearing raises
		''' SelectionChanged again and would otherwise re-run the handler on an empty selection.
		''' </summary>
		Private _ignoreMenuOptionSelectionChange As Boolean = False

#End Region

#Region "Routines"

        ''' <summary>
        ''' Check-box options only toggle IsActive here; their callback runs from CheckBox_Checked
        ''' instead.
        ''' </summary>
        Private Sub MenuOption_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs)
            If _ignoreMenuOptionSelectionChange Then Return
            Dim selectedMenuOption As MenuOption = DirectCast(DirectCast(sender, Windows.Controls.ListView).SelectedItem, MenuOption)

            If selectedMenuOption IsNot Nothing Then
                If selectedMenuOption.ShowCheckBox Then
                    selectedMenuOption.IsActive = Not selectedMenuOption.IsActive
                Else
                    If Not selectedMenuOption.ShowCheckBox Then BtnDropDown.IsDropDownOpen = False
                    InvokeMethod(selectedMenuOption)
                End If
            End If
        End Sub

        Private Sub CheckBox_Checked(ByVal sender As Object _
            , ByVal e As System.Windows.RoutedEventArgs)

            'Hack to get around in line update in c1 datagrid

            Dim checkbox As Windows.Controls.CheckBox = CType(sender, Windows.Controls.CheckBox)
            Dim item As MenuOption

            item = DirectCast(checkbox.DataContext, MenuOption)

            InvokeMethod(item)
        End Sub

        Private Sub InvokeMethod(menuItem As MenuOption)
            If menuItem.OnSelected IsNot Nothing Then menuItem.OnSelected.Invoke(menuItem)
            ' The selection is cleared after every invocation so that choosing the same item later
            ' still raises SelectionChanged.
            _ignoreMenuOptionSelectionChange = True

            MenuOption.SelectedItems.Clear()
            _ignoreMenuOptionSelectionChange = False
        End Sub

		Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()

            Dim brush As Windows.Media.SolidColorBrush = TryCast(TryFindResource("AccentColorBrush"), Windows.Media.SolidColorBrush)

            If Not brush Is Nothing Then
                Themes.Extensions.ColorExtension.CreateAccentColors(brush.Color, Resources)
            End If
        End Sub

#End Region

    End Class
End Namespace
