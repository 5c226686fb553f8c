Namespace Prilelia.Excelerator.[Shared].UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WarningCtl
    Inherits Prilelia.Excelerator.UserControls.ErrorDisplay

    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents btnOKAll As System.Windows.Forms.Button
End Class
End Namespace
