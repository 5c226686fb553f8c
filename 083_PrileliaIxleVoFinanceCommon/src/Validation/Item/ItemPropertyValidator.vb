' Runs metadata-driven property validation for items. It first widens the Address1 to Address4
' fields to 64 characters when the configured version is 7 or later, or when the IsSage1000 flag
' is set.
Imports Prilelia.API.Framework.Validation
Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class ItemPropertyValidator
    Inherits DTOPropertyValidator(Of IFinancialTransItem)

    Private _SageConfig As ISageConfiguration

    Public Property SageConfig As ISageConfiguration
        Get
            Return _SageConfig
        End Get
        Set(ByVal Value As ISageConfiguration)
            _SageConfig = Value
        End Set
    End Property

    Protected Overrides Sub BeforeStartValidation(ByVal metaDataDefinition As MetaDataDefinition)

        ' The version goes through Double and then Int32, which rounds half to even: "6.7" becomes
        ' 7 and passes, while "6.5" becomes 6 and does not.
        If (Convert.ToInt32(Convert.ToDouble(SageConfig.Version)) >= 7) OrElse SageConfig.IsSage1000 Then
            '' Adjust Metadata for the multiple address lines
            For Each field As MetaDataField In From f As MetaDataField In metaDataDefinition Where (f.Name = "Address1") OrElse (f.Name = "Address2") OrElse (f.Name = "Address3") OrElse (f.Name = "Address4")
                field.DataLength = 64
            Next
        End If

    End Sub

    Protected Overrides Function Validate(ByVal cbDetail As IFinancialTransItem) As Boolean
        Return MyBase.Validate(cbDetail)
    End Function

End Class
End Namespace
