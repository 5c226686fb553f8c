Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core

Namespace Core
	''' <summary>
	''' Class that gets the latest company name, from ui first and if not from db (session)
	''' </summary>
	Public Class CompanyNameProvider
		Implements ICompanyNameProvider

		Private _ExceleratorBase As ExceleratorBase
		Public Property ExceleratorBase() As ExceleratorBase
			Get
				Return _ExceleratorBase
			End Get
			Set(value As ExceleratorBase)
				_ExceleratorBase = value
			End Set
		End Property

		Private _MessageHeaderProvider As IMessageHeaderProvider
		Public Property MessageHeaderProvider() As IMessageHeaderProvider
			Get
				Return _MessageHeaderProvider
			End Get
			Set(value As IMessageHeaderProvider)
				_MessageHeaderProvider = value
			End Set
		End Property

		Public Event GetCompany As ICompanyNameProvider.GetCompanyEventHandler Implements ICompanyNameProvider.GetCompany

		''' <summary>
		''' The company typed in the UI wins. The session header's current company is used only when
		''' the entered name is null, empty or whitespace, and the header value is returned
		''' unchecked.
		''' </summary>
		Public Function GetCurrentCompanyName() As String Implements ICompanyNameProvider.GetCurrentCompanyName
			Dim companyName As String = String.Empty
			' The entered name must be written back into companyName by this call; if nothing is
			' written, the header value is always used.
			ExceleratorBase.GetEnteredCompany(companyName)
			If (String.IsNullOrWhiteSpace(companyName)) Then
				companyName = MessageHeaderProvider.GetHeader.CurrentCompany
			End If
			Return companyName
		End Function
	End Class
End Namespace
