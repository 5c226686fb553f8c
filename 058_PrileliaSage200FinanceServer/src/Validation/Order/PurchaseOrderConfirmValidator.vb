Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Namespace Prilelia.Sage200.Finance.Server.Validation.Order
  ''' <summary>
  ''' Declares no validation logic of its own, so its checks are whatever DTOWarningValidator
  ''' provides for PurchaseOrderDTOBase.
  ''' </summary>
  Public Class PurchaseOrderConfirmValidator
    Inherits DTOWarningValidator(Of PurchaseOrderDTOBase)

    ' This instance variable is the singleton instance of the PurchaseOrderConfirmValidator
    Private Shared _instance As IDTOValidator

    ''' <summary>
    ''' This property provides access (getter) to the singleton instance of the
    ''' PurchaseOrderConfirmValidator class.
    ''' </summary>
    ''' <value>Represents the singleton instance of the PurchaseOrderConfirmValidator
    ''' class.</value>
    ''' <returns>Returns the instance of the PurchaseOrderConfirmValidator class.</returns>
    Public Shared ReadOnly Property GetInstance() As IDTOValidator
      Get

        ' Create a new instance if one does not already exist
        If _instance Is Nothing Then
          ' Created on first access only; every later call returns this same object, so it is
          ' shared across all validated orders.
          _instance = New PurchaseOrderConfirmValidator()
        End If

        ' Return the instance to the caller
        Return _instance
      End Get
    End Property

  End Class
End Namespace
