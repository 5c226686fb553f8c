Imports System.Reflection
Imports System.Windows.Controls
Imports C1.WPF.DataGrid
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Wpf.UserControls

Namespace Prilelia.Excelerator.Sage200.Finance.Controls
''' <summary>
''' A multi-column combo whose drop-down grid gets its columns when the control loads, by reflecting
''' over TraderForBrowseDTO and adding one text column per public property it finds.
''' </summary>
Public Class TraderColumnCombo
    Inherits WPFMultiColumnCombo

    ''' <summary>
    ''' Adds the drop-down columns from TraderForBrowseDTO properties in this order. A property that
    ''' no longer exists is skipped without error, so renaming one drops its column.
    ''' </summary>
    Private Sub CustomerColumnCombo_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        ' The type is read once and reused, so each lookup below changes only the property name.
        Dim tradertype = GetType(TraderForBrowseDTO)

        ' GetProperty matches public properties by exact, case-sensitive name and returns Nothing
        ' when the name is absent, which is what the checks below rely on.
        Dim myProperty As PropertyInfo = tradertype.GetProperty("AccountReference")
        If Not myProperty Is Nothing Then
            Me.Columns.Add(New C1.WPF.DataGrid.DataGridTextColumn(myProperty))
        End If
        myProperty = tradertype.GetProperty("ShortName")
        If Not myProperty Is Nothing Then
            Me.Columns.Add(New C1.WPF.DataGrid.DataGridTextColumn(myProperty))
        End If
        myProperty = tradertype.GetProperty("AccountName")
        If Not myProperty Is Nothing Then
            Me.Columns.Add(New C1.WPF.DataGrid.DataGridTextColumn(myProperty))
        End If

        ' Balance and OnHold also get DataGridTextColumn, so every column uses the same column
        ' type whatever the property's type.
        myProperty = tradertype.GetProperty("Balance")
        If Not myProperty Is Nothing Then
            Me.Columns.Add(New C1.WPF.DataGrid.DataGridTextColumn(myProperty))
        End If

        myProperty = tradertype.GetProperty("OnHold")
        If Not myProperty Is Nothing Then
            Me.Columns.Add(New C1.WPF.DataGrid.DataGridTextColumn(myProperty))
        End If

    End Sub
End Class
End Namespace
