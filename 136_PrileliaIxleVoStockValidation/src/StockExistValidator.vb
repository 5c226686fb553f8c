Imports Prilelia.API.Framework.MetaData
Imports Prilelia.IxleVo.Common.Validation.Master
Imports Prilelia.IxleVo.Distribution.Common.Data.ST
Imports Prilelia.IxleVo.Distribution.Types.ST

''' <summary>
''' Represents a Stock DTO validator.
''' </summary>
''' <remarks>This validator modifies the way a MasterRecordExistsValidator works.
''' This way the message parameters will be the ST and ITm of the Stock record. This will
''' allow the caller to translate the ST and ITm to Location and Product Code.</remarks>
Public Class StockExistValidator
    Inherits MasterRecordExistsValidator(Of StockDTO)

#Region "Protected Methods and Variables"

    ''' <summary>
    ''' Gets the <see cref="IDTOComparer"/> used to validate existence and uniqueness.
    ''' </summary>
    ''' <value>The <see cref="IDTOComparer"/>.</value>
    Protected Overrides ReadOnly Property DTOComparer() As IDTOComparer
        Get
            ' Created on first use and reused for every later validation by this instance.
            If _dtoComparer Is Nothing Then
                _dtoComparer = New DTOComparer(True)
            End If

            Return _dtoComparer
        End Get
    End Property

    Protected Overrides Sub SetMessageParameters(ByVal masterTableDTO As StockDTO)
        ' Warehouse and Product are passed instead of the key, so callers can show the
        ' location and the product code in the message.
        MessageParameters = New List(Of String) From {masterTableDTO.Warehouse, masterTableDTO.Product}
    End Sub

    Protected Overrides Function InternalValidate(ByVal masterTableDTO As StockDTO) As Boolean
        ' Check if the key has been set before starting the internal validation.
        If String.IsNullOrWhiteSpace(masterTableDTO.Key) Then
            AddMessage("StockAPI.StockMissing")
            Return False
        Else
            Return MyBase.InternalValidate(masterTableDTO)
        End If
    End Function

    ''' <summary>
    ''' Gets the Id of the message to add if the record exists.
    ''' </summary>
    ''' <value>The Id of the message to add if the record exists should be different than empty string.</value>
    Protected Overrides ReadOnly Property RecordExistsID() As String
        Get
            Return "StockAPI.StockAlreadyExist"
        End Get
    End Property

#End Region

#Region "Private"

    ''' <summary>
    ''' Data Comparer Interface.
    ''' </summary>
    Private _dtoComparer As IDTOComparer

#End Region

End Class
