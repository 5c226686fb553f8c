' Declares a property validator for CustomerDTO that adds no members, so all of its behaviour
' comes from DTOPropertyValidatorBase.
Imports Prilelia.Sage200
Imports Prilelia.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Server.Customers.Services
Imports Prilelia.Sage200.Server.Framework

Namespace Validation
    Public Class CustomersDTOPropertyValidator
        Inherits DTOPropertyValidatorBase(Of CustomerDTO)

#Region "Contructors"
#End Region

    End Class

End Namespace
