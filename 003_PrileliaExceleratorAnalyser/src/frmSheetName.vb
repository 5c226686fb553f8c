' Modal dialog that asks for a sheet name and which adjustment columns to show. The caller sets
' SheetName and then calls InternalShowMe, which blocks until the dialog closes and reports
' whether OK was pressed. On load, a new AdjustmentOptions is filled by LoadSettings and copied
' into the check boxes. OK copies the text box and check boxes back and calls SaveSettings, so the
' options are stored only when OK is pressed. Cancel only clears the OK flag.
Partial Public Class frmSheetName

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Routes to the Cancel button, so closing this way clears the OK flag exactly as Cancel does.
    ''' </summary>
    Private Sub grpClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CmdCancel.PerformClick()
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until Close runs in a button handler; the result is False unless OK was
    ''' clicked.
    ''' </summary>
    Public Function InternalShowMe() As Boolean
        ShowDialog()
        Return m_bOKSelected
    End Function

    Private _CreateSepSheet As Boolean = False

    Private Sub CmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        SheetName = txtSheetName.Text
        m_bOKSelected = True

        _CreateSepSheet = chkSepSheet.Checked

        ' Creates the options if they were cleared after loading, so the copy below never hits a
        ' null reference.
        If Me.AdjustmentOptions Is Nothing Then
            Me.AdjustmentOptions = New AdjustmentOptions
        End If

        With Me.AdjustmentOptions
            .ShowPostingCode = chkPostingCode.Checked
            .ShowDescription = chkDescription.Checked
            .ShowAnalysis1 = chkAnalysis1.Checked
            .ShowAnalysis2 = chkAnalysis2.Checked
            .ShowAnalysis3 = chkAnalysis3.Checked
            .CreateSepSheet = chkSepSheet.Checked

            .SaveSettings()
        End With

        Me.Close()
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        m_bOKSelected = False
        Me.Close()
    End Sub

    Private _AdjustmentOptions As AdjustmentOptions

    Public Property AdjustmentOptions() As AdjustmentOptions
        Get
            Return _AdjustmentOptions
        End Get
        Set(ByVal Value As AdjustmentOptions)
            _AdjustmentOptions = Value
        End Set
    End Property

    Private m_bOKSelected As Boolean
    Public ReadOnly Property OKSelected() As Boolean
        Get
            OKSelected = m_bOKSelected
        End Get
    End Property

    Private _SheetName As String

    Public Property SheetName() As String
        Get
            Return _SheetName
        End Get
        Set(ByVal Value As String)
            _SheetName = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only by OK; stays False after Cancel.
    ''' </summary>
    Public ReadOnly Property CreateSepSheet() As Boolean
        Get
            Return _CreateSepSheet
        End Get
    End Property

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' SheetName should be set before the dialog is shown, because it seeds both the text box
        ' and the window title.
        txtSheetName.Text = SheetName
        Me.Text = SheetName

        ' Replaces any options the caller assigned, so the check boxes always start from the saved
        ' settings.
        Me.AdjustmentOptions = New AdjustmentOptions
        With Me.AdjustmentOptions
            .LoadSettings()
            chkPostingCode.Checked = .ShowPostingCode
            chkDescription.Checked = .ShowDescription
            chkAnalysis1.Checked = .ShowAnalysis1
            chkAnalysis2.Checked = .ShowAnalysis2
            chkAnalysis3.Checked = .ShowAnalysis3
            chkSepSheet.Checked = .CreateSepSheet
        End With
    End Sub
End Class
