' Extends the browse form contract with an event carrying a checkbox's new checked state.
Imports System.Windows.Forms
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Sage200.Finance.Browse
Public Interface IDownloadFormTrader
    Inherits IBrowseForm

    Event CheckboxValueChanged(checked As Boolean)
End Interface
End Namespace
