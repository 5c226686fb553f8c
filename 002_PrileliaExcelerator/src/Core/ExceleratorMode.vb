' Picks between two modes, StandardMode (0) and EntepriseMode (1), so an unset value is
' StandardMode.
Namespace Prilelia.Excelerator.Core
Public Enum ExceleratorMode
    StandardMode
    EntepriseMode
End Enum



End Namespace
