' Declares two LicenceService subclasses whose only behaviour is to return fixed enterprise and
' standard product code strings through read-only overrides; all other licence behaviour comes
' from the base class.
Imports Prilelia.API.Framework.Licence

Public Class PriceListLicence
	Inherits LicenceService

	Public Overrides ReadOnly Property EnterpriseProductCode As String
		Get
			Return "PriceListAPI"
		End Get
	End Property

	Public Overrides ReadOnly Property ProductCode As String
		Get
			Return "PriceListEEAPI"
		End Get
	End Property
End Class

Public Class PriceListExLicence
	Inherits LicenceService

	Public Overrides ReadOnly Property EnterpriseProductCode As String
		Get
			Return "E1000PRLENPR"
		End Get
	End Property

	Public Overrides ReadOnly Property ProductCode As String
		Get
			Return "E1000PRLSTPR"
		End Get
	End Property
End Class
