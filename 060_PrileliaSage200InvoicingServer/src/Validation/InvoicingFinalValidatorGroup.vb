' Replaces the inherited final validator list with a single InvoiceConfirmationValidator, resolved
' by name. It also implements IReset, but its Reset does nothing.
Imports Prilelia.Sage200.Finance.Server.Validation.SOP
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.Invoicing.Server.Validation

    Public Class InvoicingFinalValidatorGroup
        Inherits SalesOrderFinalValidatorGroup
        Implements Types.Interfaces.IReset

        Protected Overrides ReadOnly Property Validators As List(Of Prilelia.API.Common.Validation.IDTOValidator)
            Get
                ' Nothing is cached here, so every read builds a new list and resolves the
                ' validator again.
                Return New List(Of Prilelia.API.Common.Validation.IDTOValidator) From {
                    InstancesManager.Resolve(Of InvoiceConfirmationValidator)("InvoiceConfirmationValidator")
                }
            End Get
        End Property

        Public Sub Reset() Implements Types.Interfaces.IReset.Reset

        End Sub

    End Class

End Namespace
