' Checks that a stock record's supplier exists when one is given, by asking the ISupplierDAO held
' in PLSupplierDAO. A blank supplier passes. The DAO property is used directly, so it must be
' assigned before validation runs.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Types

Public Class SupplierValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

    Private _PLSupplierDAO As ISupplierDAO
    Private _PropertiesValidated As List(Of String) = {"Supplier"}.ToList()

#Region "Properties"
    Public Property PLSupplierDAO() As ISupplierDAO
        Get
            Return _PLSupplierDAO
        End Get
        Set(ByVal value As ISupplierDAO)
            _PLSupplierDAO = value
        End Set
    End Property

#End Region

#Region "Private Methods"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As StockDTO) As Boolean
        Dim result As Boolean = True
        ' The entered supplier becomes the message parameter before any check runs, including when
        ' it is blank.
        MessageParameters = {objectToValidate.Supplier}.ToList

        If Not String.IsNullOrWhiteSpace(objectToValidate.Supplier) Then
            ' Only trailing spaces are removed before the check. Exists is used rather than
            ' fetching a record, so only whether the supplier is present matters.
            If Not PLSupplierDAO.Exists(objectToValidate.Supplier.TrimEnd) Then
                AddMessage("SupplierValidatorException.InvalidSupplier")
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
