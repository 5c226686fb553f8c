' Creates the excelerator from the application context in a fixed order. First the
' ApplicationDetail goes into the details provider, since APIChannelBase builds its endpoint from
' it. Then the API channel is created eagerly, so a bad endpoint fails here. Finally the company
' name provider is wired to the new excelerator through its GetCompany event.
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Interfaces

Namespace Core
	Public MustInherit Class EnterpriseExceleratorFactoryBase(Of T)
		Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory
		Implements IEnterpriseExceleratorFactory

		Public Overrides Function CreateExcelerator() As ExceleratorBase
			CType(ApplicationContext.GetObject("EnterpriseExceleratorDetailsProvider", GetType(EnterpriseExceleratorDetailsProvider), Nothing), IEnterpriseExceleratorDetailsProvider).ApplicationDetail = ApplicationDetail
			CType(ApplicationContext.GetObject("APIFactory"), APIChannel(Of T)).GetChannel()
			Dim excelerator As ExceleratorBase = CType(ApplicationContext.GetObject("Excelerator"), ExceleratorBase)
			Dim nameProvider As ICompanyNameProvider = CType(ApplicationContext.GetObject("CompanyNameProvider"), ICompanyNameProvider)
			AddHandler nameProvider.GetCompany, AddressOf excelerator.GetEnteredCompany
			' This cast needs the container's company name provider to be the concrete
			' CompanyNameProvider.
			CType(nameProvider, CompanyNameProvider).ExceleratorBase = excelerator
			Return excelerator
		End Function

		Public Property ApplicationDetail As ApplicationDetail Implements IEnterpriseExceleratorFactory.ApplicationDetail
	End Class
End Namespace
