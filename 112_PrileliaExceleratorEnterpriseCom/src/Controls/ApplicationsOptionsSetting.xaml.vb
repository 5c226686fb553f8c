' Shows option providers as a list of radio buttons and loads whichever one is chosen into the
' embedded ctlOptions editor. When the control loads, ExtendedOptionsConfigurationProviders
' becomes the item source. The first radio button to load is checked and clicked in code, so the
' editor starts with a provider already shown. Every click takes the provider from the button's
' DataContext and hands it to the editor.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Shared.UserControls.Configuration
Imports Prilelia.Enterprise.Types.Core
Imports System.ServiceModel
Imports Prilelia.API.Types
Namespace Controls
Public Class ApplicationsOptionsSetting
    Private _isLoaded As Boolean
    Private _extendedOptionsConfigurationProvider As List(Of IOptionsConfigurationProvider)

    Private _applicationsDetails As List(Of ApplicationDetail)



    ''' <summary>
    ''' _isLoaded makes sure only the first radio button to load is auto-selected; later buttons and
    ''' later Loaded events leave it alone.
    ''' </summary>
    Private Sub OnRadioButtonLoaded(sender As Object, e As RoutedEventArgs)
        If Not _isLoaded Then
            _isLoaded = True

            DirectCast(sender, System.Windows.Controls.RadioButton).IsChecked = True
            ' Setting IsChecked does not raise Click, so the event is raised by hand to run
            ' OnItemClick for the first item.
            DirectCast(sender, System.Windows.Controls.RadioButton).RaiseEvent(New RoutedEventArgs(System.Windows.Controls.Primitives.ButtonBase.ClickEvent))
        End If
    End Sub

    Private Sub OnItemClick(sender As Object, e As RoutedEventArgs)
        ' The DataContext is the provider item bound through ItemsSource; the cast throws if the
        ' item is of any other type.
        Dim optionSetting As IOptionsConfigurationProvider = DirectCast(DirectCast(sender, System.Windows.Controls.RadioButton).DataContext,  _
                                                                        IOptionsConfigurationProvider)
        ctlOptions.OptionsConfigurationProvider = optionSetting
        ' The provider is assigned before SetDataSource is called, so the editor loads from the
        ' newly chosen provider.
        ctlOptions.SetDataSource()
    End Sub


    Public Property ExtendedOptionsConfigurationProviders() As List(Of IOptionsConfigurationProvider)
        Get
            Return _extendedOptionsConfigurationProvider
        End Get
        Set(value As List(Of IOptionsConfigurationProvider))
            _extendedOptionsConfigurationProvider = value
        End Set
    End Property

    Public Property ApplicationsDetails() As List(Of ApplicationDetail)
        Get
            Return _applicationsDetails
        End Get
        Set(value As List(Of ApplicationDetail))
            _applicationsDetails = value
        End Set
    End Property

    Private Sub ApplicationsOptionsSettingLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The list is bound only on Loaded, so callers must set the providers before the control
        ' is shown.
        displayItems.ItemsSource = ExtendedOptionsConfigurationProviders
    End Sub
End Class
End Namespace
