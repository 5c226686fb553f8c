Imports System.Windows.Controls

Partial Public Class MultiCompanySelectionControl
    Inherits UserControl

End Class
