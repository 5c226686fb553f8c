' Holds the current company name and the application detail that the channel and factory classes
' assign and read. Both properties carry Castle's DoNotWire, so container property injection
' leaves them alone. CurrentCompany starts as an empty string rather than Nothing.
Imports Castle.Core
Imports Prilelia.Enterprise.Types.Core

Namespace Core
	Public Class EnterpriseExceleratorDetailsProvider
		Implements IEnterpriseExceleratorDetailsProvider

		Private _CurrentCompany As String
		Private _ApplicationDetail As ApplicationDetail

		Public Sub New()
			CurrentCompany = String.Empty
		End Sub

		<DoNotWire()>
		Public Property CurrentCompany() As String Implements IEnterpriseExceleratorDetailsProvider.CurrentCompany
			Get
				Return _CurrentCompany
			End Get
			Set(value As String)
				_CurrentCompany = value
			End Set
		End Property

		<DoNotWire()>
		Public Property ApplicationDetail() As ApplicationDetail Implements IEnterpriseExceleratorDetailsProvider.ApplicationDetail
			Get
				Return _ApplicationDetail
			End Get
			Set(value As ApplicationDetail)
				_ApplicationDetail = value
			End Set
		End Property
	End Class
End Namespace
