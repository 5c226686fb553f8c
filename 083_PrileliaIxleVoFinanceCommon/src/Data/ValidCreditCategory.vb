' Checks a credit category by joining the ledger prefix PLCREDCAT or SLCREDCAT to the category and
' asking the system key DAO whether that key exists. For example, category "A1" checked through
' ValidPLCreditCategory looks up "PLCREDCATA1". SystemKeyDAO has to be set before Exists is
' called.
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Data
Public Interface IValidSLCreditCategory
    Inherits IValidCreditCategory
End Interface

Public Interface IValidPLCreditCategory
    Inherits IValidCreditCategory
End Interface

Public Class ValidPLCreditCategory
    Inherits ValidCreditCategory

    Protected Overrides ReadOnly Property Prefix As String
        Get
            Return "PLCREDCAT"
        End Get
    End Property

End Class

Public Class ValidSLCreditCategory
    Inherits ValidCreditCategory

    Protected Overrides ReadOnly Property Prefix As String
        Get
            Return "SLCREDCAT"
        End Get
    End Property

End Class

Public MustInherit Class ValidCreditCategory
    Inherits SageBusinessObject
    Implements IValidCreditCategory
    ''' <summary>
    ''' Each subclass supplies the text put in front of the category to form the system key.
    ''' </summary>
    Protected MustOverride ReadOnly Property Prefix As String

    Public Property SystemKeyDAO As ISystemKeyDAO Implements IValidCreditCategory.SystemKeyDAO


    Public Function Exists(category As String) As Boolean Implements IValidCreditCategory.Exists
        Return SystemKeyDAO.Exists(Prefix & category)
    End Function

End Class

End Namespace
