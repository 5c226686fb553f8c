' Fills and shows a modal WinForms error form built around an embedded error display control, or
' passes exceptions to the WPF exception dialog. The short Display overloads fill in defaults
' (zero error number, empty extra text and context, zero line) and pass them down to the
' five-argument overload. Only that overload writes the texts, sizes the form and shows it.
' Subclasses can change the heading through HeadingText, and Enter, Escape or the control's OK
' handler close the form.
Imports System.ComponentModel
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.UserControls
Imports Prilelia.Wpf
Imports Prilelia.Wpf.Models

Namespace Prilelia.Excelerator.Forms
Partial Public Class ErrorMessageDisplay
    Inherits ExceleratorBaseForm

    Public Overloads Sub Display(ByRef errorNumber As Integer, ByRef errorMessage As String, ByRef extraMessage As String)
        Display(errorNumber, errorMessage, extraMessage, "")
    End Sub

    Public Overloads Sub Display(ByRef errorNumber As Integer, ByRef errorMessage As String, ByRef extraMessage As String, ByRef context As String)
        Display(errorNumber, errorMessage, extraMessage, context, 0)
    End Sub

    Public Overloads Sub Display(ByRef errorNumber As Integer, ByRef errorMessage As String, ByRef extraMessage As String, ByRef context As String, ByVal lineNo As Integer)

        lblTitle.Text = HeadingText

        With Me.ErrorDisplay1

            .txtExtra.Text = extraMessage
            .txtMainMessage.Text = errorMessage

            ' Any nonzero error number, negative included, is shown and takes precedence over the
            ' line number. The line number appears only when the error number is zero and the line
            ' is positive; otherwise the label is cleared.
            If errorNumber Then
                .lblLineOrErrorNumber.Text = "Error number: " & errorNumber
            ElseIf lineNo > 0 Then
                .lblLineOrErrorNumber.Text = "Line No:" & lineNo.ToString()
            Else
                .lblLineOrErrorNumber.Text = String.Empty
            End If
            ' Each call starts with the detail section collapsed, whatever state an earlier
            ' display left it in.
            .chkShowDetail.CheckState = CheckState.Unchecked

            .txtContext.Text = context
            .ShowDetail(False)

        End With

        ' The form is sized from the control with 2 extra pixels of width and 30 of height, so a
        ' 400 by 300 control gives a 402 by 330 form.
        pnlContents.Size = ErrorDisplay1.Size
        Me.Size = New Size(pnlContents.Size.Width + 2, pnlContents.Size.Height + 30)

        Me.ActiveControl = ErrorDisplay1.btnClose

        Me.ShowDialog()

    End Sub

    Protected Overridable ReadOnly Property HeadingText As String
        Get
            Return "An Error has occurred..."
        End Get
    End Property

    Public Overloads Sub Display(ByRef errorMessage As String)
        Display(0, errorMessage, String.Empty)
    End Sub

    Public Overloads Sub Display(ByRef errorMessage As String, ByRef extraMessage As String)
        Display(0, errorMessage, extraMessage)
    End Sub

    Public Overloads Sub Display(Ex As Exception)
        Dim vm As ExceptionDialogViewModel = New ExceptionDialogViewModel(Ex, "An unexpected error occured:")

        Dim dialog As Wpf.PrileliaButtonForm = New ExceptionDialog(vm)

        dialog.ShowDialog()
    End Sub


    Public Overloads Sub Display(errorDTO As ErrorMessageDTO)

        With errorDTO
            ' MessageId always goes into the extra text, while the source ID line is added only
            ' when SourceId is set.
            Dim extra As String = "MessageID:" & .MessageId & vbCrLf

            If .SourceId IsNot Nothing Then
                extra &= "SourceID:" & .SourceId.ToString()
            End If

            ErrorDisplay1.HelpSection = errorDTO.MessageId

            ' SourceId is also passed as the line number, so a positive SourceId appears as "Line
            ' No:" when the error number is zero.
            Display(0, .Description, extra, .Context, CInt(errorDTO.SourceId))

        End With
    End Sub

    Private Sub frmErrorMessage_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ErrorDisplay1.OKSelectedHandler = Sub()
                                              Me.Close()
                                          End Sub
    End Sub

    Protected Overrides Sub KeyHandler(ByVal e As KeyPressEventArgs)
        If (e.KeyChar = CChar(ChrW(Keys.Enter))) Or (e.KeyChar = CChar(ChrW(Keys.Escape))) Then
            '13 is code for Carriage Return - fires when you press return
            Me.Close()
        End If
    End Sub

    Private Sub frmErrorMessage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ErrorDisplay1.OKSelectedHandler = Sub()
                                              Me.Close()
                                          End Sub
    End Sub

    ''' <summary>
    ''' Keeps the form's size tied to the control whenever the control resizes after Display, using
    ''' the same offsets as Display.
    ''' </summary>
    Private Sub ErrorDisplay1_SizeChanged(sender As Object, e As EventArgs) Handles ErrorDisplay1.SizeChanged
        pnlContents.Size = ErrorDisplay1.Size
        Me.Size = New Size(pnlContents.Size.Width + 2, pnlContents.Size.Height + 30)
    End Sub

End Class
End Namespace
