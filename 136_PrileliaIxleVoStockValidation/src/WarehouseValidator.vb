' Checks that a stock record names a warehouse and that it exists, looking it up through the
' IStkwhDAO held in StkwhDAO, which must be set before validation. Unlike the other field checks
' here, a blank warehouse is an error rather than a pass or a default.
Imports Prilelia.API.Framework.Common
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Common
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports System.ServiceModel

Public Class WarehouseValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Private _StkwhDAO As IStkwhDAO
    Private _PropertiesValidated As List(Of String) = {"Warehouse"}.ToList()

#Region "Properties"
    Public Property StkwhDAO() As IStkwhDAO
        Get
            Return _StkwhDAO
        End Get
        Set(ByVal value As IStkwhDAO)
            _StkwhDAO = value
        End Set
    End Property

#End Region

#Region "Private Methods"
    Protected Overrides Function InternalValidate(ByVal stockDTO As StockDTO) As Boolean
        Dim result As Boolean = True
        ' The entered warehouse becomes the message parameter before either check runs, so both
        ' failure messages share it.
        MessageParameters = {stockDTO.Warehouse}.ToList

        ' Null, empty and whitespace-only values all fail here, and no lookup is made.
        If String.IsNullOrWhiteSpace(stockDTO.Warehouse) Then
            AddMessage("WarehouseValidatorException.BlankWarehouse")
            result = False
        Else
            Dim objSTStkwh As Prilelia.IxleVo.Distribution.Types.DTO.StkwhDTO
            ' The warehouse is passed untrimmed, so any trailing spaces reach the DAO.
            objSTStkwh = StkwhDAO.GetData(stockDTO.Warehouse)
            ' A lookup that returns Nothing means no warehouse record matched, so validation
            ' fails.
            If objSTStkwh Is Nothing Then
                AddMessage("WarehouseValidatorException.InvalidWarehouse")
                result = False
            End If
        End If

        Return result
    End Function


    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property
#End Region
End Class
