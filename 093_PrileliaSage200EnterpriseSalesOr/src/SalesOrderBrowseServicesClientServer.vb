' Declares browse services for sales orders, quotations and returns. Each class adds no members to
' the generic base and only binds it to its own Ex licence type.
Imports Prilelia.API.Common
Imports Prilelia.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.InputData
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Sage.Accounting.SOP

Public Class SalesOrderBrowseServicesClientServer
  Inherits BrowseServicesClientServer(Of SalesOrderExLicence)


End Class

Public Class SalesQuotationsBrowseServicesClientServer
  Inherits BrowseServicesClientServer(Of SalesQuotationExLicence)


End Class

Public Class SalesReturnsBrowseServicesClientServer
  Inherits BrowseServicesClientServer(Of SalesReturnsExLicence)


End Class
