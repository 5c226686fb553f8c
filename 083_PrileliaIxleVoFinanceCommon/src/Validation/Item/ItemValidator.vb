' Common base for item validators, typed to IFinancialTransItem and declaring no base properties
' unless a subclass overrides them.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public MustInherit Class ItemValidator
    Inherits SEDTOValidator(Of IFinancialTransItem)

    Protected Overrides ReadOnly Property BaseProperties As String()
        Get
            Return {}
        End Get
    End Property

End Class
End Namespace
