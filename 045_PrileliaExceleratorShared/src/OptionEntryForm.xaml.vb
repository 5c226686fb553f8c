' A WPF options dialog: OptionsEntry creates the form, assigns a configuration provider and shows
' it modally. Assigning the provider loads the hosted options control and sets the caption. The OK
' command writes the edited section back through that same provider and closes the dialog.
Imports System.Windows
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Shared.UserControls.Configuration
Imports Prilelia.Excelerator.UI
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf

Namespace Prilelia.Excelerator.Shared

    Public Class OptionEntryForm
        Inherits ButtonFormWithValidation(Of UserOptions)

        Public Property OptionsConfigurationProvider As IOptionsConfigurationProvider
            Get
                Return MyBase.UserControlToShow.OptionsConfigurationProvider
            End Get
            Set(ByVal value As IOptionsConfigurationProvider)
                MyBase.UserControlToShow.OptionsConfigurationProvider = value
                ' This runs after the provider is assigned, so the data source is reset each time
                ' a provider is set.
                MyBase.UserControlToShow.SetDataSource()
                ' With an ApplicationName of "Excel" the caption becomes "Options - Excel"; a
                ' Nothing provider leaves just "Options".
                MyBase.ViewModel.Caption = "Options" & If(value IsNot Nothing, " - " & value.ApplicationName, String.Empty)
            End Set
        End Property

        Sub New()
            MyBase.New()

            ' OK is bound to OKExecute; the "User Options" caption set here is replaced a few
            ' lines below.
            Dim vm As New ValidationViewModel With {.Caption = "User Options", .Buttons = Enums.MessageBoxWindowButtons.OKCancel, .OKCommand = New RelayCommand(AddressOf OKExecute)}
            MyBase.ViewModel = vm

            ' Through OptionsEntry the provider is set only after this constructor; the property
            ' setter then updates the caption.
            MyBase.ViewModel.Caption = "Options" & If(OptionsConfigurationProvider IsNot Nothing, " - " & OptionsConfigurationProvider.ApplicationName, String.Empty)
        End Sub
        Private Sub OKExecute(obj As Object)

            ' DirectCast throws InvalidCastException if the control's DataContext is any type
            ' other than ApplicationOptionsSection.
            Dim optionsSection = DirectCast(MyBase.UserControlToShow.DataContext, Prilelia.Excelerator.Configuration.ApplicationOptionsSection)
            ' When the template path box is disabled, the section's TemplatePath keeps its loaded
            ' value; only an editable path is copied from the text box.
            If MyBase.UserControlToShow.txtTemplatePath.IsEnabled Then
                optionsSection.TemplatePath.KeyValue = MyBase.UserControlToShow.txtTemplatePath.Text
            End If
            ' A provider must already be set when OK is pressed, because this is the only place
            ' the section is persisted.
            Me.OptionsConfigurationProvider.Save(optionsSection)

            Me.Close()
        End Sub

    End Class

    Public Class OptionsEntry
        Implements Prilelia.Excelerator.Core.IOptionEntry

        Public Function EnterOptions(optionConfigurationProvider As IOptionsConfigurationProvider) As Boolean Implements Prilelia.Excelerator.Core.IOptionEntry.EnterOptions
            ' The object initializer runs the property setter after the constructor, so the
            ' setter's caption replaces the constructor's.
            Dim optionForm As New OptionEntryForm With {.OptionsConfigurationProvider = optionConfigurationProvider}
            Dim optionEntry = optionForm.ShowDialog()
            ' Returns True only when the dialog result is OK; Cancel or any other result gives
            ' False.
            Return optionEntry = Enums.MessageBoxWindowResult.OK
        End Function

    End Class
End Namespace
