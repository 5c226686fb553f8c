' Supplies IConfirmation instances, returning a new Confirmation object from each Create call.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Shared

    Public Class ConfirmationFactory
        Implements IConfirmationFactory

        Public Function Create() As IConfirmation Implements IConfirmationFactory.Create
            Return New Confirmation
        End Function
    End Class
End Namespace
