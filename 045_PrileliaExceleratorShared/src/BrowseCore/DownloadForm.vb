' Browse dialog for downloads that adds three radio buttons choosing how downloaded data is
' placed: clear first, append, or append from the current cell. The last choice is read from user
' settings when the button area is built and saved when any dialog button is clicked. The setting
' stores the option's number, while the radios are matched by caption.
Imports System.Windows.Controls

Namespace Prilelia.Excelerator.Shared.BrowseCore

    Public Class DownloadForm : Inherits BrowseForm
        Const ClearCaption As String = "Clear before download"
        Const AppendCaption As String = "Append"
        Const AppendFromCurrentCaption As String = "Append from current cell"

        ''' <summary>
        ''' Keeps the enum's default value until a radio becomes checked.
        ''' </summary>
        Private _downloadClearOption As DownloadClearOption
        Public ReadOnly Property DownloadClearOption As DownloadClearOption
            Get
                Return _downloadClearOption
            End Get
        End Property

#Region " Overrides "

        Public Property ApplicationName As String

        Protected Overrides Sub OnOKSelected()
            ' Saves settings before the base OK logic, both on the OK command path and on the exit
            ' path.
            My.Settings.Save()
            MyBase.OnOKSelected()
        End Sub

        Private Function CreateOpt(caption As String, savedSetting As String) As RadioButton
            ' A radio starts checked only when the resolved setting equals its caption exactly.
            Dim isChecked As Boolean = savedSetting = caption
            Dim radio = New RadioButton() With {
                .GroupName = "DownloadOptions",
                .Content = caption,
                .Margin = New Windows.Thickness(10),
                .HorizontalAlignment = Windows.HorizontalAlignment.Right,
                .VerticalAlignment = Windows.VerticalAlignment.Center
            }
            ' The handler is attached before IsChecked is set, so a radio that starts checked
            ' sets _downloadClearOption too.
            AddHandler radio.Checked, AddressOf OnRadioSelectionChanged
            radio.IsChecked = isChecked
            Return radio
        End Function

        Protected Overrides Sub OnButtonClick(sender As Button)
            ' Saved for any button, Cancel included, before the base class closes the form.
            My.Settings.DefaultDownloadOption = CStr(DownloadClearOption)
            My.Settings.Save()
            MyBase.OnButtonClick(sender)
        End Sub

        Private Sub OnRadioSelectionChanged(sender As Object, e As Windows.RoutedEventArgs)
            ' A caption that matches none of the three cases leaves the current option unchanged.
            Dim destination = CType(sender, RadioButton).Content.ToString
            Select Case destination
                Case ClearCaption
                    Me._downloadClearOption = DownloadClearOption.ClearAll
                Case AppendCaption
                    Me._downloadClearOption = DownloadClearOption.Append
                Case AppendFromCurrentCaption
                    Me._downloadClearOption = DownloadClearOption.AppendFromCurrent
            End Select
        End Sub

        Protected Overrides Function CreateButtonLeftSide() As StackPanel
            ' The base panel is built but discarded, and the returned panel holds only the radio
            ' buttons.
            MyBase.CreateButtonLeftSide()

            Dim actionsPanel = New StackPanel() With {
                .Orientation = Orientation.Horizontal
            }

            With Me.BrowseControl
                Dim storedValue = My.Settings.DefaultDownloadOption
                ' An empty setting falls back to the clear option. A value that matches no option
                ' leaves every radio unchecked.
                If String.IsNullOrWhiteSpace(storedValue) Then storedValue = ClearCaption
                ' The setting holds the option's number; it is matched by the option's caption.
                If storedValue = CStr(DownloadClearOption.ClearAll) Then storedValue = ClearCaption
                If storedValue = CStr(DownloadClearOption.Append) Then storedValue = AppendCaption
                If storedValue = CStr(DownloadClearOption.AppendFromCurrent) Then storedValue = AppendFromCurrentCaption
                With actionsPanel.Children
                    .Add(CreateOpt(ClearCaption, storedValue))
                    .Add(CreateOpt(AppendCaption, storedValue))
                    .Add(CreateOpt(AppendFromCurrentCaption, storedValue))
                End With
            End With
            Return actionsPanel
        End Function

#End Region

    End Class
End Namespace
