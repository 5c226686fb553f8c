' Checks the delivery quantity tolerance text held in the record's Stockxpg part by passing it to
' the shared CheckTolerance routine. The constructor sets the prefix that CheckTolerance puts
' before its message keys, so a failure adds DelQtyInvalidCharacterInTolerance or
' DelQtyInvalidSyntaxInTolerance.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Class DelQtyToleranceValidator : Inherits ToleranceValidatorBase

    Private _PropertiesValidated As List(Of String) = {"Stockxpg.DeliveryQtyTol"}.ToList
    Private _MessagePrefix As String

    Public Sub New()
        ' The prefix must be set here, before any validation runs, or the message keys built by
        ' CheckTolerance would lack it.
        MessagePrefix = "DelQty"
    End Sub

#Region "Functionality"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        Return CheckTolerance(objectToValidate.Stockxpg.DeliveryQtyTol)
    End Function
#End Region

#Region "Properties"
    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property

    Protected Overrides Property MessagePrefix As String
        Get
            Return _MessagePrefix
        End Get
        Set(value As String)
            _MessagePrefix = value
        End Set
    End Property
#End Region

End Class
