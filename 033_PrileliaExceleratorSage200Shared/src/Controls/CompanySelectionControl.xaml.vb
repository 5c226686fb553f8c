' Provides the WPF content of a company picker that sits inside a Windows Forms form. The caller
' sets CompaniesList, shows the form, and after it closes reads IsOk and SelectedCompany. Enter,
' Escape, double-click and both buttons all route through ButtonClickHandler. That handler records
' whether OK was chosen and closes the host form, except when OK is pressed with no company
' selected.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Namespace Prilelia.Excelerator.Sage200.Shared.Controls
Public Class CompanySelectionControl

    Dim _isOk As Boolean

    Public Property CompaniesList As List(Of Prilelia.API.Types.Models.CompanyDetailDTO)
        Get
            Return Me.lstCompanies.ItemsSource
        End Get
        Set(value As List(Of Prilelia.API.Types.Models.CompanyDetailDTO))
            Me.lstCompanies.ItemsSource = value

            ' An empty list leaves nothing selected; a Nothing value fails here on Count.
            If value.Count > 0 Then
                Me.lstCompanies.SelectedIndex = 0
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedCompany As Prilelia.API.Types.Models.CompanyDetailDTO
        Get

            If _isOk Then
                Return Me.lstCompanies.SelectedItem
            Else
                ' After Cancel or Escape, or before any button is used, no company is returned
                ' even if one is highlighted.
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property IsOk As Boolean
        Get
            Return _isOk
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub CatchControlKey(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        If e.Key = Windows.Input.Key.Enter Then
            ButtonClickHandler(btnOk, Nothing)
        ElseIf e.Key = Windows.Input.Key.Escape Then
            ButtonClickHandler(btnCancel, Nothing)
        End If
    End Sub

    Private Sub ButtonClickHandler(ByVal sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOk.Click, btnCancel.Click
        ' OK is recognised by the button's caption, so a caption other than "OK" makes the button
        ' act as Cancel.
        _isOk = CType(sender, System.Windows.Controls.Button).Content = "OK"
        If _isOk AndAlso Me.lstCompanies.SelectedItem Is Nothing Then
            Prilelia.Wpf.CustomMessage.ShowMessage("Please select company from the list.", "Select company...",
                                  System.Windows.Forms.MessageBoxIcon.Information,
                                  System.Windows.Forms.MessageBoxButtons.OK,
                                  System.Windows.Forms.MessageBoxDefaultButton.Button1)

        Else
            ' Walks from this control's window handle to the Windows Forms form hosting it, then
            ' closes that form.
            Dim window As Windows.Forms.Form = System.Windows.Forms.Control.FromChildHandle(CType(PresentationSource.FromVisual(CType(sender, Visual)), System.Windows.Interop.HwndSource).Handle).FindForm()
            window.Close()

        End If
    End Sub

    Private Sub CompaniesListControl(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lstCompanies.MouseDoubleClick
        If Not Me.lstCompanies.SelectedItem Is Nothing Then
            ButtonClickHandler(btnOk, Nothing)
        End If
    End Sub
End Class
End Namespace
