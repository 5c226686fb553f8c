' Confirms that a stock record's Packaging code exists in the code table read by the injected
' CECenacodeDAO under group "019". An empty packaging value is accepted without a lookup.
#Region " Imports "

Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.CE

#End Region

Public Class PackageValidator
    Inherits MasterDTOValidatorBase(Of StockDTO)

Protected Overrides Function InternalValidate(objectToValidate As StockDTO) As Boolean
Dim blnResult As Boolean = True

' The Packaging value is passed as is, without trimming, and a Nothing result from GetData counts
' as an unknown code.
If Not String.IsNullOrWhiteSpace(objectToValidate.Packaging) AndAlso CECenacodeDAO.GetData("019", objectToValidate.Packaging) Is Nothing Then
AddMessage("PackageValidatorException.InvalidPackage")

blnResult = False
End If

Return blnResult
End Function

Private _PropertiesValidated As List(Of String) = New List(Of String) From {"Packaging"}

Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
Get
Return _PropertiesValidated
End Get
End Property

''' <summary>
''' The DAO must be assigned before validating a record with non-blank Packaging, since the lookup
''' calls it directly.
''' </summary>
Private _CECenacodeDAO As ICECenacodeDAO

Public Property CECenacodeDAO() As ICECenacodeDAO
Get
Return _CECenacodeDAO
End Get
Set(ByVal value As ICECenacodeDAO)
_CECenacodeDAO = value
End Set
End Property

End Class
