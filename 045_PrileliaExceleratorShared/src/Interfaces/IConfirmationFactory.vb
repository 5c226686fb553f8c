' Creates the IConfirmation used to ask the user for confirmation.
Namespace Prilelia.Excelerator.Shared.Interfaces
Public Interface IConfirmationFactory
    Function Create() As IConfirmation
End Interface
End Namespace
