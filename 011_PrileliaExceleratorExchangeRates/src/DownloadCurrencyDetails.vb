' Collects exchange rate download choices in a borderless dialog form. The caller fills the
' currency lists, the year list and LastPeriod before showing it, and Load hands them to the
' embedded DownloadDetails1 control. That control's OK and Cancel events end the dialog. On OK,
' the control's selections are saved into ExchangeRateDownloadRanges, and DownloadProcess and
' DownloadMode report the outcome.
Imports Prilelia.Excelerator.Forms

Imports Prilelia.Excelerator.Shared.BrowseCore

Imports Prilelia.IxleVo.Finance.Types.CE

Public Class DownloadCurrencyDetails
    ''' <summary>
    ''' Becomes True only in SaveData. Cancel, the close button and disposal all set it back to
    ''' False.
    ''' </summary>
    Dim _download As Boolean = False
    ''' <summary>
    ''' Set after the first custom fill, so later Paint events skip redrawing the heading and
    ''' border.
    ''' </summary>
    Private _isDone As Boolean
    ReadOnly Property DownloadProcess() As Boolean
        Get
            Return _download
        End Get
    End Property
    Public Property CurrencyTypeList As List(Of CurrencyTypeDTO)
    Public Property CurrencyCodeList As List(Of CurrencyCodeDTO)
    Public Property CurrencyYearList As List(Of String)
    Public Property LastPeriod As Short
    Public Property ExchangeRateDownloadRanges As ExchangeRateDownloadRanges

    ReadOnly Property DownloadMode As DownloadClearOption
        Get
            Return _downloadMode
        End Get
    End Property

    Private _downloadMode As DownloadClearOption

    ''' <summary>
    ''' OK path: the ranges object is filled by the control, which also returns the clear mode. The
    ''' flag is set before Close so the caller sees a confirmed download.
    ''' </summary>
    Private Sub SaveData()
        _downloadMode = DownloadDetails1.SaveSelections(Me.ExchangeRateDownloadRanges)
        _download = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Resets the result on dispose, so the caller must read DownloadProcess and DownloadMode
    ''' before disposing the form.
    ''' </summary>
    Private Sub DownloadCurrency_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _download = False
    End Sub

    Private Sub CloseForm()
        _download = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Paint passes False, so the fill runs once unless a caller forces a repaint with True.
    ''' </summary>
    Private Sub PaintControls(force As Boolean)
        If _isDone = False Or force Then
            _isDone = True
            CustomDraw.FillControlWithBorder(pnlHeading, False, False, 0, Nothing)
            CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
        End If
    End Sub

    Private Sub GrpCloseClick(sender As Object, e As EventArgs) Handles picClose.Click, Panel3.Click
        CloseForm()
    End Sub

    ''' <summary>
    ''' Hovering over the close area paints it dark red, and MouseLeave clears it back to
    ''' transparent.
    ''' </summary>
    Private Sub GrpCloseMouseEnter(sender As Object, e As EventArgs) Handles Panel3.MouseEnter, picClose.MouseEnter
        CustomDraw.FillControlWithBorder(Panel3, True, False, 5, Color.DarkRed)
    End Sub

    Private Sub GrpCloseMouseLeave(sender As Object, e As EventArgs) Handles Panel3.MouseLeave, picClose.MouseLeave
        Panel3.BackgroundImage = Nothing
        Panel3.BackColor = Color.Transparent
    End Sub

    Private Sub Panel1_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlHeading.MouseDown, lblTitle.MouseDown
        ' The button name is "Left" only when the left button alone is held, so a drag starts only
        ' for a plain left press.
        If String.Compare(Control.MouseButtons.ToString(), "Left") = 0 Then
            CustomDraw.MouseDown(sender, e)
        End If
    End Sub

    Private Sub Panel1MouseMove(sender As Object, e As MouseEventArgs) Handles pnlHeading.MouseMove, lblTitle.MouseMove
        If String.Compare(Control.MouseButtons.ToString(), "Left") = 0 Then
            CustomDraw.MouseMove(Me, e)
        End If
    End Sub

    Private Sub Panel1MouseUp(sender As Object, e As MouseEventArgs) Handles pnlHeading.MouseUp, lblTitle.MouseUp
        If e.Button = MouseButtons.Left Then
            CustomDraw.MouseUp(Me, e)
        End If
    End Sub

    Private Sub DownloadCurrencyDetails_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With DownloadDetails1
            .CurrencyCodeList = CurrencyCodeList
            .CurrencyTypeList = CurrencyTypeList
            .CurrencyYearList = CurrencyYearList
            .LastPeriod = LastPeriod
        End With
        ' Removing before adding keeps exactly one subscription if Load runs again, so OK or
        ' Cancel never fires its handler twice.
        RemoveHandler DownloadDetails1.CancelSelected, AddressOf CloseForm
        AddHandler DownloadDetails1.CancelSelected, AddressOf CloseForm
        RemoveHandler DownloadDetails1.OKSelected, AddressOf SaveData
        AddHandler DownloadDetails1.OKSelected, AddressOf SaveData
    End Sub

    Private Sub DownloadCurrencyDetails_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        PaintControls(False)
    End Sub

End Class
