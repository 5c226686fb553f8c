' Rejects a stock record whose InventoryType holds any value other than M. Null, empty and
' all-whitespace values pass without a message.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

#End Region

Public Class InvalidInventoryTypeValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
        ' Only trailing spaces are trimmed, so "M  " passes while " M" or "X" fails and records
        ' the InvalidInventoryType message.
        If Not String.IsNullOrWhiteSpace(objectToValidate.InventoryType) AndAlso
           objectToValidate.InventoryType.TrimEnd() <> "M" AndAlso
           objectToValidate.InventoryType <> " " Then
            AddMessage("CommonValidatorException.InvalidInventoryType")

            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Holds the single DTO property name this validator covers. The PropertiesValidated override
    ''' hands it to the base class.
    ''' </summary>
    Private _PropertiesValidated As List(Of String) = New List(Of String) From {"InventoryType"}

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
