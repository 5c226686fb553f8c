' Modal dialog that collects a new worksheet name; callers read OKSelected and SheetName after it
' closes to learn whether and how to rename.
Namespace Prilelia.Excelerator.Shared
Public Class frmRenameSheet

#Region "Private Variables"
    ''' <summary>
    ''' Assigned only when OK is clicked, so after a cancel it keeps whatever value it held before.
    ''' </summary>
    Private _SheetName As String
    Private _OKSelected As Boolean
#End Region ' Private Variables

#Region "Public Properties"

    Public ReadOnly Property SheetName() As String
        Get
            Return _SheetName
        End Get
    End Property

    Public ReadOnly Property OKSelected() As Boolean
        Get
            Return _OKSelected
        End Get
    End Property

#End Region ' Public Properties

#Region "Event Handlers"
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        SelectOK()
    End Sub

    Private Sub SelectOK()
        Me._OKSelected = True
        ' The text is stored exactly as typed, even an empty string.
        Me._SheetName = Me.txtSheetName.Text
        ' The tooltip is attached only at confirmation, just before the form closes.
        Me.ttSheetName.SetToolTip(Me.txtSheetName, "Enter the new name for the current active worksheet")
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me._OKSelected = False
        Me.Close()
    End Sub

    Private Sub frmRenameSheet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Resetting on each load means a form shown again after an earlier OK starts out
        ' unconfirmed.
        Me._OKSelected = False
    End Sub

#End Region ' Event Handlers

End Class
End Namespace
