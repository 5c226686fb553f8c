' Dialog that edits four true/false settings held in a PORConfig object. On Load the check boxes
' are filled from PORConfig, OK writes them back and sets OKSelected, and Cancel closes without
' writing anything. The caller must assign PORConfig before the form loads, because both Load and
' OK read its members. A shared default instance is kept and rebuilt once disposed, and closing
' always disposes the form.
Option Explicit On
Option Strict On

Imports Prilelia.Excelerator.Forms


Namespace Forms

Partial Class PORExOptions
    Inherits ExceleratorBaseForm

    ''' <summary>
    ''' True only after OK is clicked, so callers read OKSelected after the dialog closes to decide
    ''' whether PORConfig changed.
    ''' </summary>
    Private _okSelected As Boolean
    Private _porConfig As PORConfig

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As PORExOptions
    Private Shared m_InitializingDefInstance As Boolean

    Public Shared Property DefInstance() As PORExOptions
        Get
            ' A new form is built when none exists or the last one was disposed, which happens on
            ' every close through ReleaseResources.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag tells the constructor it is running for DefInstance, so the constructor
                ' records itself as the default instance.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New PORExOptions()
                m_InitializingDefInstance = False
            End If
            Return m_vb6FormDefInstance
        End Get
        Set(ByVal value As PORExOptions)
            m_vb6FormDefInstance = value
        End Set
    End Property
#End Region

    Public Sub New()

        MyBase.New()

        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub


    Public ReadOnly Property OKSelected() As Boolean
        Get
            Return _okSelected
        End Get
    End Property

    Public Property PORConfig() As PORConfig
        Get
            Return _porConfig
        End Get
        Set(ByVal value As PORConfig)
            _porConfig = value
        End Set
    End Property

    Private Sub CmdCancelClick(ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        _okSelected = False
        Me.Close()
    End Sub


    Private Sub CmdOKClick(ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        _okSelected = True

        ' The values are written into whatever object PORConfig refers to, so the caller sees the
        ' changes without any copy-back step.
        With PORConfig
            .LoadOrderOnEntry = chkLoadOrderOnChange.Checked
            .ShowCommentsOnBrowse = chkShowCommentsOnBrowse.Checked
            .BrowseOnlyForSupplier = chkBrowseOnlySupplier.Checked
            .BlankCarriesForward = chkBlankCarriesForward.Checked
        End With

        Me.Close()
    End Sub

    Private Sub FrmPORExOptionsLoad(ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Resetting here means a re-shown form never reports an OK from an earlier showing.
        _okSelected = False

        With PORConfig
            chkLoadOrderOnChange.Checked = .LoadOrderOnEntry
            chkShowCommentsOnBrowse.Checked = .ShowCommentsOnBrowse
            chkBrowseOnlySupplier.Checked = .BrowseOnlyForSupplier
            chkBlankCarriesForward.Checked = .BlankCarriesForward
        End With

    End Sub

    Private Sub ReleaseResources(ByVal eventSender As System.Object, _
            ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Me.Dispose(True)
    End Sub

End Class

End Namespace
