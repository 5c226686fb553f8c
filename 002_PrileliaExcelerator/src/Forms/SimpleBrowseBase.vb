' A pick-list dialog. The base class routes the Enter key, the OK button and a list double-click
' to the abstract OnOKClick hook and then closes the form. It also sends close-glyph clicks to the
' Cancel button and passes left-button mouse events on the title area to CustomDraw. The generic
' subclass binds DTOList to C1List1 on Load, preselects the row whose text exactly matches
' InitialValue, and on OK copies the chosen row into SelectedRecord. Callers set DTOList,
' InitialValue and Title before showing the form, then read SelectedRecord after it closes.
Namespace Prilelia.Excelerator.Forms
Public MustInherit Class SimpleBrowseBase

    Private Sub SimpleBrowseBaseKeyDown(ByVal sender As Object,
                                        ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter takes the same accept-and-close path as clicking OK.
        If e.KeyCode = Keys.Enter Then
            CmdOKClick(Me, e)
        End If

    End Sub

    Private Sub BrowseLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        OnBrowseLoad()
    End Sub
    ''' <summary>
    ''' Empty hook, called from the Load handler, that subclasses may override.
    ''' </summary>
    Protected Overridable Sub OnBrowseLoad()

    End Sub

    Private Sub GrpCloseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles picClose.Click, Panel3.Click
        ' The close glyph and its panel delegate to btnCancel, so whatever is attached to that
        ' button runs here too.
        btnCancel.PerformClick()
    End Sub

    Private Sub GrpCloseMouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles picClose.MouseEnter, Panel3.MouseEnter
        CustomDraw.FillControlWithBorder(Panel3, True, False, 5, Drawing.Color.DarkRed)
    End Sub

    Private Sub GrpCloseMouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles picClose.MouseLeave, Panel3.MouseLeave
        ' Undoes the hover highlight by dropping the painted image and restoring a transparent
        ' background.
        Panel3.BackgroundImage = Nothing
        Panel3.BackColor = Color.Transparent
    End Sub

    Private Sub Panel1_MouseDown(ByVal sender As Object,
                                 ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles lblTitle.MouseDown, Panel1.MouseDown

        ' This compares the name of the current MouseButtons state with "Left". A combined press
        ' such as "Left, Right" does not match, so only a pure left press reaches CustomDraw.
        If String.Compare(MouseButtons.ToString, "Left") = 0 Then
            ' MouseDown passes the clicked control, while MouseMove and MouseUp pass the form
            ' itself.
            CustomDraw.MouseDown(sender, e)
        End If

    End Sub

    Private Sub Panel1_MouseMove(ByVal sender As Object,
                                 ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles lblTitle.MouseMove, Panel1.MouseMove

        If String.Compare(MouseButtons.ToString, "Left") = 0 Then
            CustomDraw.MouseMove(Me, e)
        End If

    End Sub

    Private Sub Panel1_MouseUp(ByVal sender As Object,
                               ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles lblTitle.MouseUp, Panel1.MouseUp

        If e.Button = MouseButtons.Left Then
            CustomDraw.MouseUp(Me, e)
        End If

    End Sub

    Private Sub CmdOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' OnOKClick runs before Close so the record is captured while the list still holds its
        ' selection.
        OnOKClick()
        Me.Close()
    End Sub


    Private Sub C1List1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1List1.DoubleClick
        OnOKClick()
        Me.Close()
    End Sub
    Private Sub C1List1KeyDown(ByVal sender As Object,
                               ByVal e As System.Windows.Forms.KeyEventArgs) Handles C1List1.KeyDown
        If e.KeyCode = Keys.Enter Then
            CmdOKClick(Me, e)
        End If

    End Sub

    Protected MustOverride Sub OnOKClick()
    Public MustOverride Property Title As String
End Class

Public Class SimpleBrowseOfT(Of TDto) : Inherits SimpleBrowseBase
    Public Sub New()
        MyBase.New
    End Sub
    ''' <summary>
    ''' Stores the caller's list as the data source for Load; InitialValue is matched against the
    ''' list's display text.
    ''' </summary>
    Public Sub New(ByVal dtoList As List(Of TDto), ByVal initialValue As String, ByVal title As String)
        MyBase.New
        _dtoList = dtoList
        _initialValue = initialValue
        _title = title
    End Sub

    Private _selectedRecord As TDto
    Public ReadOnly Property SelectedRecord As TDto
        Get
            Return _selectedRecord
        End Get

    End Property

    Dim _dtoList As System.Collections.Generic.IEnumerable(Of TDto)
    Public Property DTOList As IEnumerable(Of TDto)
        Get
            Return _dtoList
        End Get
        Set(ByVal value As IEnumerable(Of TDto))
            _dtoList = value
        End Set
    End Property


    Protected Overrides Sub OnOKClick()
        With C1List1
            If .SelectedIndex >= 0 Then
                ' The row is read back from the bound DataSource by position, so it is the element
                ' of DTOList shown at that index. With no selection (-1), SelectedRecord keeps the
                ' value reset on Load.
                Me._selectedRecord = .DataSource(.SelectedIndex)
            End If
        End With
    End Sub


    Dim _initialValue As String
    Public Property InitialValue As String
        Get
            Return _initialValue
        End Get
        Set(ByVal value As String)
            _initialValue = value
        End Set
    End Property

    Dim _title As String
    Public Overrides Property Title As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    Private Sub SimpleBrowseOfTLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        C1List1.DataSource = _dtoList
        ' Clears any earlier pick so a reused form does not return a stale record.
        _selectedRecord = Nothing
        Me.lblTitle.Text = Me.Title
        If Not String.IsNullOrEmpty(_initialValue) Then
            ' A negative index means no item matched. For example, "B" against items "A","B" gives
            ' 1, and the second row is preselected.
            Dim index As Integer = C1List1.FindStringExact(_initialValue)
            If index >= 0 Then C1List1.SelectedIndex = index
        End If

    End Sub
End Class
End Namespace
