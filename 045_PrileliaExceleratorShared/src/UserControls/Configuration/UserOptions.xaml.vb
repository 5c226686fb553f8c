' Shows and edits the application options held by a provider. SetDataSource must run after the
' provider is set: it binds the provider's options as the data context, collapses the first grid
' row and disables path editing when a server template is used, and hands the context to the keys
' control. Save writes the edited options back through the provider and records that changes were
' saved.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Forms
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.[Shared].UserControls.Configuration

    Partial Public Class UserOptions

        Public Property OptionsConfigurationProvider As IOptionsConfigurationProvider

        Private _changesSaved As Boolean

        Public ReadOnly Property ChangesSaved As Boolean
            Get
                Return _changesSaved
            End Get
        End Property

        Public Sub SetDataSource()

            If OptionsConfigurationProvider IsNot Nothing Then

                Dim _options As ApplicationOptionsSection

                _options = OptionsConfigurationProvider.Options
                ' Clearing the context first makes bindings refresh even when the provider returns
                ' the same options object.
                Me.DataContext = Nothing
                Me.DataContext = _options

                If OptionsConfigurationProvider.UseServerTemplate Then
                    ' A height of 0 collapses the first grid row, and 40 shows it again.
                    Me.grdMain.RowDefinitions(0).Height = New GridLength(0)
                Else
                    Me.grdMain.RowDefinitions(0).Height = New GridLength(40)
                End If


                ' The keys control is shown only when at least one key exists.
                If _options.Keys.Count = 0 Then
                    ctlUserKeysControl.Visibility = Visibility.Collapsed
                Else
                    ctlUserKeysControl.Visibility = Visibility.Visible
                End If

                txtTemplatePath.IsEnabled = Not OptionsConfigurationProvider.UseServerTemplate
                btnBrowse.IsEnabled = txtTemplatePath.IsEnabled

                ctlUserKeysControl.SetDataSource(Me.DataContext)

            End If

        End Sub

        Private Sub BrowseClick(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnBrowse.Click

            Dim frmFilesLocation As New System.Windows.Forms.FolderBrowserDialog

            ' Only OK applies the folder, so cancelling leaves the path text unchanged.
            If frmFilesLocation.ShowDialog() = DialogResult.OK Then
                txtTemplatePath.Text = frmFilesLocation.SelectedPath
            End If

        End Sub


        Private Sub Save()

            If Me.OptionsConfigurationProvider IsNot Nothing Then

                Dim _options As ApplicationOptionsSection

                _options = Me.DataContext

                ' The path is copied only while editable, so under a server template the stored
                ' path is kept.
                If txtTemplatePath.IsEnabled Then
                    _options.TemplatePath.KeyValue = txtTemplatePath.Text
                End If

                Me.OptionsConfigurationProvider.Save(_options)

                ' This stays False when no provider is set, because nothing was saved.
                Me._changesSaved = True

            End If

        End Sub


    End Class

End Namespace
