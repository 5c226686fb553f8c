' Four outcomes for a warning: ignore it, its type, all, or cancel.
Namespace Prilelia.Excelerator.Core
Public Enum WarningDisplayResult
    IgnoreWarning
    IgnoreWarningType
    CancelProcessing
    IgnoreAllWarnings
End Enum
End Namespace
