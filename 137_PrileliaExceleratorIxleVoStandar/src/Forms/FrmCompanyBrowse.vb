' Shows a borderless dialog for picking a company from a list the caller supplies, then returns
' control through callbacks the caller sets. The caller assigns DataSource, ExitHandler and
' OKHandler before the form loads. Load binds the combo box to that list. OK, Cancel or the close
' glyph invokes the matching callback and then closes the form, so SelectedCompany can still be
' read inside the callback. Dragging the title panel or label moves the form, and the custom
' borders are drawn on the first Paint only.
Imports Prilelia.Excelerator.Shared.Data
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Forms

Namespace Forms
Public Class FrmCompanyBrowse

#Region "Constructors"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Members"
    Private _ExConfiguration As IExConfiguration
    Private _exitHandler As ExitDelegate
    Private _okHandler As SaveDelegate
    Private _dataSource As List(Of ExcelCompaniesDTO)
    Private _isDone As Boolean

    Public Delegate Sub ExitDelegate()
    Public Delegate Sub SaveDelegate()

#End Region

#Region "Public Properties"

    Public Property ExConfiguration As IExConfiguration
        Get
            Return _ExConfiguration
        End Get
        Set(value As IExConfiguration)
            _ExConfiguration = value
        End Set
    End Property

    Public Property ExitHandler As ExitDelegate
        Get
            Return _exitHandler
        End Get
        Set(ByVal value As ExitDelegate)
            _exitHandler = value
        End Set
    End Property

    Public Property OKHandler As SaveDelegate
        Get
            Return _okHandler
        End Get
        Set(ByVal value As SaveDelegate)
            _okHandler = value
        End Set
    End Property

    Public ReadOnly Property SelectedCompany() As ExcelCompaniesDTO
        Get
            ' Items come from DataSource, so the cast holds. With no selection, for example an
            ' empty list, this returns Nothing.
            Return CType(cboCompanies.SelectedItem, ExcelCompaniesDTO)
        End Get
    End Property

    Public Property DataSource() As List(Of ExcelCompaniesDTO)
        Get
            Return _dataSource
        End Get
        Set(ByVal value As List(Of ExcelCompaniesDTO))
            _dataSource = value
        End Set
    End Property

#End Region

#Region "Private Methods"

    Private Sub FrmCompanyBrowseLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Binding happens only here, so DataSource must be set before the form loads. Assigning it
        ' afterwards does not rebind the combo box.
        cboCompanies.DataSource = DataSource
        cboCompanies.DisplayMember = "Description"
    End Sub

    Private Sub CmdCancelClick() Handles CancelButton1.ButtonClicked
        ' The delegate is called directly, so ExitHandler must be set before any cancel, or a
        ' NullReferenceException is raised.
        ExitHandler.Invoke()
        Me.Close()
    End Sub

    Private Sub CmdOkClick() Handles OkButton1.ButtonClicked
        ' The callback runs before Close, so it can still read SelectedCompany from the live combo
        ' box.
        OKHandler.Invoke()
        Me.Close()
    End Sub

    Private Sub GrpCloseClick(ByVal sender As Object, ByVal e As EventArgs) Handles Panel3.Click, picClose.Click
        ' Clicking the close glyph or its panel is treated exactly as Cancel, so ExitHandler runs
        ' too.
        CmdCancelClick()
    End Sub

    Private Sub GrpCloseMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles Panel3.MouseEnter, picClose.MouseEnter
        CustomDraw.FillControlWithBorder(Panel3, True, False, 5, Drawing.Color.DarkRed)
    End Sub

    Private Sub GrpCloseMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles Panel3.MouseLeave, picClose.MouseLeave
        ' Undoes the dark red hover fill drawn on MouseEnter.
        Panel3.BackgroundImage = Nothing
        Panel3.BackColor = Color.Transparent
    End Sub

    Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
        'MouseDown for drag and drop
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Only left-button drags count. The sender starts the drag, but Move and Up pass the
            ' form itself, so the whole window moves.
            CustomDraw.MouseDown(sender, e)
        End If
    End Sub

    Private Sub Panel1MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
        'MouseMove for drag and drop
        If e.Button = Windows.Forms.MouseButtons.Left Then
            CustomDraw.MouseMove(Me, e)
        End If
    End Sub

    Private Sub Panel1MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
        'MouseUp for drag and drop
        If e.Button = Windows.Forms.MouseButtons.Left Then
            CustomDraw.MouseUp(Me, e)
        End If
    End Sub

    Private Sub EnterpriseLoginPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        PaintControls()
    End Sub

    Private Sub PaintControls(Optional ByVal force As Boolean = False)
        ' _isDone limits border drawing to the first Paint. Passing force = True redraws anyway.
        If Not _isDone Or force Then
            _isDone = True
            CustomDraw.FillControlWithBorder(Panel1, False, False, 0, Nothing)
            CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
        End If

    End Sub

#End Region

End Class
End Namespace
