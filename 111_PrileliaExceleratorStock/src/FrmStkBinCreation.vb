' Hosts StockBinCreation1 and records whether the control closed with a true result, which callers
' read through IsOk.
Imports Prilelia.Excelerator.Forms
Public Class FrmStkBinCreation
    Inherits ExceleratorBaseForm

    Private _isOk As Boolean

    Private Sub FrmStkBinCreation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        With StockBinCreation1
            ' The handlers are wired on Load, so IsOk stays False until the control calls OnExit.
            .BeforeExitHandler = AddressOf BeforeExit
            .CloseHandler = AddressOf OnExit
        End With
    End Sub

    Public ReadOnly Property IsOk() As Boolean
        Get
            Return _isOk
        End Get
    End Property

    Protected Function BeforeExit(ByVal isOk As Boolean) As Boolean
        ' Allows every exit, whatever isOk is.
        Return True
    End Function


    Private Sub OnExit(ByVal value As Boolean)
        _isOk = value
        If _isOk = True Then OnOKSelected()
    End Sub

    Private Sub OnOKSelected()

    End Sub

End Class
