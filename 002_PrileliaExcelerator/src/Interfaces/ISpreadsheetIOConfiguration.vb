' Holds a single Boolean setting, ValidateLengthOnLoad.
Namespace Prilelia.Excelerator.Interfaces
Public Interface ISpreadsheetIOConfiguration

#Region " Public Properties "

    Property ValidateLengthOnLoad As Boolean

#End Region ' Public Properties

End Interface
End Namespace
