' A message dialog that either shows a progress message without blocking, or asks the user to
' choose with OK/Cancel or Yes/Yes to All/Cancel buttons. Callers set the caption, button and
' checkbox properties and then call ShowProgress. The Load handler picks which button set is
' visible from ButtonMode. Each button stores its choice in a field and closes the form, and the
' caller reads OKSelected, YesButtonResult or DontShowSelected afterwards. The form is shared
' through DefInstance, and a Graphics object made in ShowProgress lets the label's Resize handler
' size the panels until the form closes.
Namespace Prilelia.Excelerator.Forms
Partial Public Class UserPrompt

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As UserPrompt
    Private Shared m_InitializingDefInstance As Boolean
    ''' <summary>
    ''' Hands out the shared form and builds a new one when none exists or the last one was
    ''' disposed; since the Closed handler disposes the form, the first access after a close returns
    ''' a fresh instance with default settings.
    ''' </summary>
    Public Shared Property DefInstance() As UserPrompt
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New UserPrompt()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As UserPrompt)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Disposing on close is what makes DefInstance rebuild the form, so property values set on the
    ''' closed instance do not carry over.
    ''' </summary>
    Private Sub ReleaseResources(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Me.Dispose(True)
    End Sub
#End Region

    Private m_bIsLoaded As Boolean
    Private m_bOKSelected As Boolean
    Private m_bShowCancel As Boolean
    Private m_iButtonMode As Integer
    Private m_iYesButtonResult As Integer
    Private m_bIsModal As Boolean
    Private m_sYesCaption As String = ""
    Private m_sYesAllCaption As String = ""
    Private m_lBaseWidth As Integer
    Private m_sCaption As String = ""
    Private Const m_lNormalHeight As Integer = 1485
    Private Const m_lHeightWithDontShow As Integer = 1635
    Private m_bShowDontShow As Boolean
    Private m_bDontShowSelected As Boolean
    Private _CancelButtonCaption As String = String.Empty
    ''' <summary>
    ''' When set to False, ShowProgress shows nothing and reports OK as selected, so callers
    ''' continue as if the user had agreed.
    ''' </summary>
    Private m_bShowAnything As Boolean = True

    'To suppress dialog in certain contexts
    Public Property ShowAnything() As Boolean
        Get
            Return Me.m_bShowAnything
        End Get
        Set(ByVal value As Boolean)
            Me.m_bShowAnything = value
        End Set
    End Property

    'Only modify the cancel text - not any other caption
    Public Property CancelButtonCaption() As String
        Get
            Return Me._CancelButtonCaption
        End Get
        Set(ByVal value As String)
            Me._CancelButtonCaption = value
        End Set
    End Property


    ''' <summary>
    ''' Only the OK handler sets this, from the checkbox. Once it is True, every later ShowProgress
    ''' call on this instance returns at once and leaves OKSelected unchanged.
    ''' </summary>
    Public ReadOnly Property DontShowSelected() As Boolean
        Get
            Return (m_bDontShowSelected)
        End Get
    End Property


    Public Property ShowDontShow() As Boolean
        Get
            ShowDontShow = m_bShowDontShow
        End Get
        Set(ByVal NewState As Boolean)
            m_bShowDontShow = NewState
        End Set
    End Property

    Public Property FormsCaption() As String
        Get
            FormsCaption = m_sCaption
        End Get
        Set(ByVal NewCaption As String)
            m_sCaption = NewCaption
        End Set
    End Property

    Public Property YesCaption() As String

        Get
            Return m_sYesCaption

        End Get
        Set(ByVal Value As String)

            m_sYesCaption = Value
        End Set
    End Property

    Public Property YesAllCaption() As String

        Get
            Return m_sYesAllCaption

        End Get
        Set(ByVal Value As String)

            m_sYesAllCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' 1 means Yes, 2 means Yes to All and 3 means the Yes-mode Cancel. Load resets it to 0, so it
    ''' stays 0 when the form is closed any other way.
    ''' </summary>
    Public ReadOnly Property YesButtonResult() As Integer

        Get
            Return m_iYesButtonResult

        End Get

    End Property


    ''' <summary>
    ''' Values below 3 show OK/Cancel and values of 3 or more show the Yes buttons; mode 1 also
    ''' hides Cancel even when ShowCancel is True.
    ''' </summary>
    Public Property ButtonMode() As Integer

        Get
            ButtonMode = m_iButtonMode

        End Get
        Set(ByVal NewButtonMode As Integer)

            m_iButtonMode = NewButtonMode

        End Set
    End Property

    Public Property ShowCancel() As Boolean

        Get
            ShowCancel = m_bShowCancel
        End Get
        Set(ByVal NewShowCancel As Boolean)

            m_bShowCancel = NewShowCancel

        End Set
    End Property

    Public ReadOnly Property OKSelected() As Boolean

        Get

            OKSelected = m_bOKSelected

        End Get
    End Property


    ''' <summary>
    ''' Closing is skipped unless Load has run and Closed has not yet run.
    ''' </summary>
    Public Sub CloseForm()
        If m_bIsLoaded Then
            Me.Close()
        End If
    End Sub



    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        m_bOKSelected = False
        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        m_bOKSelected = True
        ' The checkbox is only read on OK, so a cancelled prompt never records the don't-show
        ' choice.
        m_bDontShowSelected = Me.chkDontShowAgain.CheckState = CheckState.Checked
        Me.Close()

    End Sub

    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        m_iYesButtonResult = 1
        Me.Close()

    End Sub

    Private Sub cmdYesAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        m_iYesButtonResult = 2
        Me.Close()

    End Sub

    Private Sub cmdYesAllCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        m_iYesButtonResult = 0
        Me.Close()

    End Sub

    Private Sub Form_Initialize()


        m_bShowCancel = False
        m_iButtonMode = 0


    End Sub

    Private Sub frmProgress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim bShow As Boolean
        m_iYesButtonResult = 0 'initialize to cancel result before is user opts out of changes
        m_bIsLoaded = True

        ' For example, mode 2 with ShowCancel True in a modal call shows both OK and Cancel, while
        ' mode 1 with the same settings shows only OK.
        If m_iButtonMode < 3 Then

            bShow = False
            Call ShowYesAllButtons(bShow)

            'We need to suppress the cancel button sometimes - like the dialog making
            'a recommendation.
            cmdCancel.Visible = CBool(m_bShowCancel And (m_iButtonMode <> 1) And m_bIsModal)
            ' A modeless progress display has no caller waiting for a choice, so OK is only shown
            ' when the form is modal.
            cmdOK.Visible = m_bIsModal
        Else
            'change to yes, yes to all cancel, need some way to distinguish for uer.
            bShow = True
            Call ShowYesAllButtons(bShow)

            ' An empty or whitespace-only caption falls back to the default text; the same rule is
            ' used for Yes to All and Cancel below.
            If Me.YesCaption.Trim = String.Empty Then
                cmdYes.Text = "Yes"
            Else
                cmdYes.Text = Me.YesCaption
            End If


            If Me.YesAllCaption.Trim = String.Empty Then
                cmdYesAll.Text = "Yes to All"
            Else
                cmdYesAll.Text = Me.YesAllCaption
            End If

            'Alternate cancel string
            If Me.CancelButtonCaption.Trim = String.Empty Then
                cmdYesAllCancel.Text = "Cancel"
            Else
                cmdYesAllCancel.Text = Me.CancelButtonCaption
            End If

            ' Hiding the OK/Cancel pair leaves only the three Yes-mode buttons visible.
            bShow = False
            Call ShowOKCancelButtons(bShow)

        End If


    End Sub

    Private Sub frmProgress_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        m_bIsLoaded = False
        ' The Graphics object is released here, so the Resize handler stops resizing until the
        ' next ShowProgress call.
        If _Graphics IsNot Nothing Then
            _Graphics.Dispose()
            _Graphics = Nothing
        End If
    End Sub


    Private Sub ShowYesAllButtons(ByRef bShow As Boolean)


        cmdYes.Visible = bShow
        cmdYesAll.Visible = bShow
        cmdYesAllCancel.Visible = bShow

    End Sub

    Private Sub ShowOKCancelButtons(ByRef bShow As Boolean)

        cmdCancel.Visible = bShow
        cmdOK.Visible = bShow

    End Sub

    Private Sub lblProgressMessage_AutoSizeChanged(ByVal sender As Object, ByVal e As EventArgs)


    End Sub

    Private Sub lblProgressMessage_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


    End Sub

    Public Sub ShowProgress(ByRef sMessage As String, Optional ByRef bDoModal As Boolean = False)
        If Not m_bDontShowSelected Then
            If ShowAnything = False Then
                m_bOKSelected = True
                Exit Sub
            End If

            If m_bIsLoaded And bDoModal Then
                Me.EndModelessMessage()
            End If

            ' The previous Graphics object is disposed before it is replaced, and
            ' lblMessage_Resize uses the new one to measure the message text.
            If _Graphics IsNot Nothing Then _Graphics.Dispose()
            _Graphics = Me.CreateGraphics()

            ' The loaded state is taken before Show runs, because Load will set the field; it
            ' decides below whether the window already exists.
            Dim bIsLoaded As Boolean = m_bIsLoaded
            m_bIsModal = bDoModal

            Me.Text = FormsCaption
            With Me.lblMessage
                .Text = sMessage


                .Refresh()
            End With
            If Me.ShowDontShow Then
                Me.chkDontShowAgain.Visible = True
            Else
                Me.chkDontShowAgain.Visible = False
            End If

            ' A modeless call to a form that is already open only redraws it with the new text.
            ' Otherwise ShowDialog blocks until a button closes the form, and Show returns at
            ' once.
            If (Not m_bIsModal) And (bIsLoaded) Then
                Me.Refresh()
            Else
                If bDoModal Then
                    Me.ShowDialog()
                Else
                    Me.Show()
                End If
            End If
        End If



    End Sub

    Private isInitializingComponent As Boolean

    ''' <summary>
    ''' Only the text is replaced, so button visibility, caption and checkbox stay as the last
    ''' ShowProgress call left them.
    ''' </summary>
    Public Sub ChangeModelessMessage(ByRef sMessage As String)

        lblMessage.Text = sMessage
        Me.Refresh()

    End Sub

    Public Sub EndModelessMessage()

        If m_bIsLoaded Then
            Me.Close()
        End If

    End Sub

    Private Sub cmdYesAllCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYesAllCancel.Click

        m_iYesButtonResult = 3
        Me.Close()

    End Sub

    Private Sub cmdYesAll_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYesAll.Click

        m_iYesButtonResult = 2
        Me.Close()

    End Sub

    Private Sub cmdYes_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click

        m_iYesButtonResult = 1
        Me.Close()

    End Sub


    Private Sub lblMessage_AutoSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lblMessage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMessage.Resize
        If Not (_Graphics Is Nothing) Then
            ' The message panel becomes as wide as the measured text plus the label's left offset;
            ' for example, 200 px of text at left 12 gives 212, and a 90 px button panel then
            ' makes the form 302 wide with the buttons starting at 212.
            pnlMessage.Width = CInt(_Graphics.MeasureString(lblMessage.Text, lblMessage.Font).Width + lblMessage.Left)

            Me.Width = pnlMessage.Width + pnlButton.Width
            pnlButton.Left = pnlMessage.Width


        End If

    End Sub

    Private _Graphics As System.Drawing.Graphics

    Private Sub cmdYesAllCancel_Click_2(ByVal sender As Object, ByVal e As EventArgs)

    End Sub


End Class
End Namespace
