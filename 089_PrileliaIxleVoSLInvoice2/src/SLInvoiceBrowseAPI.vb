' Sales invoice browse API taking all its behaviour from FinanceBrowseAPI.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.SL

Public Class SlInvoiceBrowseApi
    Inherits FinanceBrowseAPI
    Implements ISLInvoiceBrowseAPI
End Class
