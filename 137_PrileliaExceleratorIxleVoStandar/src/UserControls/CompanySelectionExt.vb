' Extends the company selection control with behaviour backed by a connections configuration
' section. MasterConnectionLoad reads the section from ConnectionConfig, fills cmbCompany from
' ExcelCompaniesDAO, and binds the combo's Text to the section's MasterCompanyName. The overridden
' buttons then work on that shared _connSection. Test builds a connection for the master company
' and tests it; OK stores the selected company and saves the section before the base OKHandler
' runs; Exit can offer to save first. MasterConnectionLoad therefore has to run first, and until a
' section has loaded, Test and OK only show a message.
Imports System.Windows.Forms
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.Excelerator.IxleVo.Standard.Data
Imports Prilelia.Excelerator.Shared.Data
Namespace UserControls

''' <summary>
''' Event arguments that carry one height value, in the public field lNewHeight.
''' </summary>
Public NotInheritable Class ChangeHeightEventArgs
    Inherits System.EventArgs
    Public lNewHeight As Integer

    Public Sub New(ByVal lNewHeight As Integer)
        Me.lNewHeight = lNewHeight
    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CompanySelectionExt
    Inherits CompanySelection

#Region " Private Properties "
    ''' <summary>
    ''' Read by CmbExitClick to decide whether to ask about saving. SaveData resets it to False.
    ''' </summary>
    Private _dataChanged As Boolean = False
    ''' <summary>
    ''' Stays Nothing if GetSection throws. The Test and OK overrides check for that before touching
    ''' it.
    ''' </summary>
    Private _connSection As ConnectionSection = Nothing

#End Region


#Region " Public Properties "
    ''' <summary>
    ''' ConnectionConfig
    ''' </summary>
    Public Property ConnectionConfig() As IConnectionConfig

    ''' <summary>
    ''' ConnectionServices
    ''' </summary>
    Public Property ConnectionServices() As IConnectionServices

    ''' <summary>
    ''' ExcelCompaniesDAO
    ''' </summary>
    Public Property ExcelCompaniesDAO() As IExcelCompaniesDAO

    ''' <summary>
    ''' MasterDBProvider
    ''' </summary>
    Public Property MasterDBProvider() As IMasterDbProvider

#End Region

    Public Sub MasterConnectionLoad()
        Try
            ' A failure only shows a message, and loading goes on to the binding step below.
            _connSection = Me.ConnectionConfig.GetSection()
        Catch ex As Exception
            MessageBox.Show("Error loading connections file:" & ex.Message)
        End Try

        Try
            Me.cmbCompany.DisplayMember = "Company"
            ' DisplayMember is set before DataSource so the list shows each item's Company value.
            Me.cmbCompany.DataSource = Me.ExcelCompaniesDAO.GetDTOs()
            ' Clearing first lets this method run more than once. Adding a second Text binding to
            ' the same control would throw.
            Me.cmbCompany.DataBindings.Clear()
            ' The binding copies the combo text back into MasterCompanyName, so TestHandler sees
            ' whatever the user picked or typed.
            Me.cmbCompany.DataBindings.Add("Text", _connSection, "MasterCompanyName")
        Catch ex As Exception
            Dim msgForm As New Prilelia.Excelerator.Forms.ErrorMessageDisplay
            msgForm.Display(ex)
        End Try
    End Sub


    Private Function TestHandler() As Boolean
        Try
            ' The company name comes from the loaded _connSection, while the master connection
            ' config is read fresh from ConnectionConfig.GetSection.
            Dim connectionInfo As SageConnectionConfig = Me.ConnectionServices.GetConnectionFromMaster(_connSection.MasterCompanyName, Me.ConnectionConfig.GetSection.MasterConnectionConfig)
            Me.ConnectionServices.TestConnection(connectionInfo)
            Prilelia.Wpf.CustomMessage.ShowMessage("Company connection test successful.", "Success...", System.Windows.Forms.MessageBoxIcon.Information, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
            Return True
        Catch ex As Exception
            Dim msgForm As New Prilelia.Excelerator.Forms.ErrorMessageDisplay
            msgForm.Display(ex)
            Return False
        End Try
    End Function


    Protected Overrides Sub CmdOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If _connSection Is Nothing Then
            MessageBox.Show("Connections file is not loaded.")
            Exit Sub
        End If
        ' SelectedItem is Nothing when the typed text matches no list entry, so TryCast yields
        ' Nothing and the user is asked to pick one.
        Dim company As ExcelCompaniesDTO = TryCast(Me.cmbCompany.SelectedItem, ExcelCompaniesDTO)
        If company Is Nothing Then
            Prilelia.Wpf.CustomMessage.ShowMessage("Please select company from list.", "Data required...", MessageBoxIcon.Warning, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If
        ' Set before saving so that SaveData writes the chosen name.
        _connSection.MasterCompanyName = company.Company

        'Save the file
        SaveData()

        ' Reached only after SaveData returns. If saving throws, OKHandler does not run.
        MyBase.CmdOKClick(sender, e)
    End Sub

    Protected Overrides Sub CmdTestClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If _connSection Is Nothing Then
            MessageBox.Show("Connections file is not loaded.")
            Exit Sub
        End If
        ' Runs TestHandler directly instead of the base, so the TestConnectionHandler delegate is
        ' not invoked.
        Call TestHandler()
    End Sub

    ''' <summary>
    ''' Calls the base, and so ExitHandler, unless the user cancels the save prompt.
    ''' </summary>
    Protected Overrides Sub CmbExitClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim process As Boolean = True

        If _dataChanged = True Then
            ' No exits without saving; Yes saves first and then exits.
            Dim dlgResult As DialogResult = MessageBox.Show(Me, "Save changes?", "Save data", MessageBoxButtons.YesNoCancel)
            If dlgResult = Windows.Forms.DialogResult.Yes Then
                SaveData()
                _dataChanged = False
            End If
            If dlgResult = Windows.Forms.DialogResult.Cancel Then
                process = False
            End If
        End If
        If process Then MyBase.CmbExitClick(sender, e)
    End Sub

    Private Sub SaveData()
        ' Writes the whole shared section, including the MasterCompanyName kept in step by the
        ' combo binding.
        Me.ConnectionConfig.SaveSection(_connSection)
        _dataChanged = False
    End Sub
End Class
End Namespace
