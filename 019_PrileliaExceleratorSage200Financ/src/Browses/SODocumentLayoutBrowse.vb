' Document layout browse for sales orders: the shared layout base class does the listing, and this
' class only supplies the form caption and DocumentTypeEnum.SOrder as the document type to show.
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base.Interfaces


Namespace Prilelia.Excelerator.Sage200.Finance.Browses

	Public Class SODocumentLayoutBrowse
		Inherits DocumentLayoutBaseBrowse

		Public Sub New(services As IBrowseServicesServer, settingsService As ISettingsService)
			MyBase.New(services, settingsService, "")
		End Sub

		Protected Overrides ReadOnly Property FormCaption As String
			Get
				Return "Sales Orders Layouts"
			End Get
		End Property
		Protected Overrides ReadOnly Property DocumentType As DocumentTypeEnum
			Get
				Return DocumentTypeEnum.SOrder
			End Get
		End Property
	End Class
End Namespace
