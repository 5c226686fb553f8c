' Hosts the MasterConnectionExt1 control in a window and hands it the DAO and connection services
' the caller set on this form. On load, both callbacks of the inner control are pointed at one
' method that closes this form. The form and its content panel are made to resize with the
' control, and the control is initialised last.
Imports Prilelia.Excelerator.IxleVo.Standard.Data
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports System.Windows.Forms

Public Class MasterConnection
#Region "Constructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Public Properties"

    Public Property ExcelCompaniesDAO() As IExcelCompaniesDAO

    Public Property ConnectionConfig() As IConnectionConfig

    Public Property ConnectionServices() As IConnectionServices

#End Region

#Region "Private Methods"

    Private Sub ExitHandler()
        lblTitle.Text = "Enter the master database details"
        Me.Close()
    End Sub

    Private Sub MasterConnectionLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        MasterConnectionExt1.ExitHandler = AddressOf ExitHandler
        ' OK and exit both just close this form, and any saving is left to the inner control.
        MasterConnectionExt1.OKHandler = AddressOf ExitHandler
        lblTitle.Text = "Enter the master database details"
        Me.AutoSize = True
        Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        pnlContents.AutoSize = True
        pnlContents.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink

        With MasterConnectionExt1
            .LayoutChanged = AddressOf MasterConnLayoutChanged
            .ExcelCompaniesDAO = ExcelCompaniesDAO
            .ConnectionConfig = ConnectionConfig
            .ConnectionServices = ConnectionServices
            ' Initialise runs after the three services and LayoutChanged are assigned. They are
            ' copied at load, so set them on this form before showing it.
            .Initialise()
        End With

    End Sub


    Private Sub MasterConnLayoutChanged()
        ' Runs whenever the inner control reports a layout change, so the form repaints after
        ' resizing.
        PaintControls()
    End Sub

#End Region

End Class
