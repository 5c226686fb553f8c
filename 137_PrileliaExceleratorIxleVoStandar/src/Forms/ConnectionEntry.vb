Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.Excelerator.IxleVo.Standard.Data

Namespace Forms
''' <summary>
''' Callers must set ConnectionConfig and ConnectionServices before the form loads, because Load
''' reads the config section and hands both to the child controls.
''' </summary>
Public Class ConnectionEntry
    Inherits Prilelia.Excelerator.Forms.ExceleratorBaseForm
    Public Property ExcelCompaniesDAO As IExcelCompaniesDAO
    Public Property ConnectionConfig As IConnectionConfig
    Public Property ConnectionServices As IConnectionServices
    Public Property MasterConnection As MasterConnection
    ''' <summary>
    ''' Selects and displays the SelectCompany or SageConnection controls accordling
    ''' to whether UseMaster is set in the configuration file
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChooseControl()
        CompanySelection1.Visible = UseMasterToolStripMenuItem.CheckState = CheckState.Checked
        ' The saved UseMaster flag decides which control shows, not the menu check. This works
        ' because CheckedChanged saves the flag before CheckStateChanged calls this method.
        If ConnectionConfig.GetSection.UseMaster Then
            ' The panel holds only one of the two controls at a time. Lookups go by Name, so the
            ' designer names must stay unique.
            If pnlContents.Controls.ContainsKey(SageConnection1.Name) Then
                pnlContents.Controls.RemoveByKey(SageConnection1.Name)
            End If
            If Not pnlContents.Controls.ContainsKey(CompanySelection1.Name) Then
                pnlContents.Controls.Add(CompanySelection1)
            End If
            ' The company list is reloaded each time the master view is shown.
            CompanySelection1.MasterConnectionLoad()
            SageConnection1.Visible = False
            CompanySelection1.Visible = True
        Else
            If pnlContents.Controls.ContainsKey(CompanySelection1.Name) Then
                pnlContents.Controls.RemoveByKey(CompanySelection1.Name)
            End If
            If Not pnlContents.Controls.ContainsKey(SageConnection1.Name) Then
                pnlContents.Controls.Add(SageConnection1)
            End If
            SageConnection1.SetUseMaster(False)
            SageConnection1.Visible = True
            CompanySelection1.Visible = False


        End If
    End Sub

    Private Sub ConnectionEntryLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load our dependant controls 
        CompanySelection1.ConnectionConfig = ConnectionConfig
        CompanySelection1.ConnectionServices = Me.ConnectionServices
        SageConnection1.ConnectionConfig = ConnectionConfig
        SageConnection1.ConnectionServices = Me.ConnectionServices
        'load rhe handlers for the Exit and OK butotns
        SageConnection1.ExitHandler = AddressOf ExitHandler
        ' OK on the direct connection only closes the dialog. Nothing is saved here for that path.
        SageConnection1.OKHandler = AddressOf ExitHandler
        CompanySelection1.ExitHandler = AddressOf ExitHandler
        CompanySelection1.OKHandler = AddressOf SaveHandler
        ' need tis to repopulate whne the user hits save on the master conn dialog 
        CompanySelection1.ExcelCompaniesDAO = ExcelCompaniesDAO

        SageConnection1.Initialise()
        ChooseControl()
        Me.AutoSize = True
        Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        pnlContents.AutoSize = True
        pnlContents.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
        ' If this differs from the designer's Unchecked state, both check events fire. The config
        ' is then rewritten with the same value and ChooseControl runs a second time.
        UseMasterToolStripMenuItem.CheckState = IIf(ConnectionConfig.GetSection.UseMaster, CheckState.Checked, CheckState.Unchecked)

        lblTitle.Text = "Enter Excelerator connection details"
        ' This is hooked up after ChooseControl, so layout changes during load do not repaint.
        SageConnection1.LayoutChanged = AddressOf SageConnLayoutChanged


    End Sub

    Private Sub SageConnLayoutChanged()
        Me.PaintControls()
    End Sub

    'Handler called when Exit is clicked
    Private Sub ExitHandler()
        Me.Close()
    End Sub
    'Handler called when OK clicked. Save the master connection
    ' name retrieved from the company list
    Private Sub SaveHandler()
        ' set the master connection name in the config
        Dim section As ConnectionSection = ConnectionConfig.GetSection
        ' The combo text is stored as is, even when it is empty.
        section.MasterCompanyName = CompanySelection1.cmbCompany.Text
        ConnectionConfig.SaveSection(section)
        'then exit
        Me.Close()
    End Sub

    Private Sub UseMasterToolStripMenuItemCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseMasterToolStripMenuItem.CheckedChanged
        'save the configuration to file as the boiler function reads it, not from the user controls
        Dim savesection As ConnectionSection = ConnectionConfig.GetSection
        savesection.UseMaster = UseMasterToolStripMenuItem.Checked
        ConnectionConfig.SaveSection(savesection)

    End Sub

    Private Sub UseMasterToolStripMenuItemCheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseMasterToolStripMenuItem.CheckStateChanged

        ChooseControl()
        Me.PaintControls()
    End Sub

    Private Sub ConfigureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigureToolStripMenuItem.Click
        ' MasterConnection must be set before this item is clicked.
        MasterConnection.ShowDialog()

        If pnlContents.Controls.ContainsKey(CompanySelection1.Name) Then

        End If


    End Sub

    Private Sub SageConnection1_CloseSelected() Handles SageConnection1.CloseSelected
        Me.Close()
    End Sub

    ' The control taken out of the panel is not disposed with the form, so dispose it here.
    Private Sub ConnectionEntryDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        If Not SageConnection1.IsDisposed Then SageConnection1.Dispose()
        If Not CompanySelection1.IsDisposed Then CompanySelection1.Dispose()
    End Sub

End Class
End Namespace
