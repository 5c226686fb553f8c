' Factory that makes browse forms come out as DownloadFormTrader, the download form that carries
' the show-hidden checkbox.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Sage200.Finance.Browse
	Public Class ExtendedDownloadFormFactory
		Implements IBrowseFormFactory


		Public Function CreateBrowseForm() As IBrowseForm Implements IBrowseFormFactory.CreateBrowseForm
			Return New DownloadFormTrader()
		End Function
	End Class
End Namespace
