' Declares DownloadBrowseFormBase in the finance namespace; the class has no members and adds no
' behaviour of its own.
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Interfaces
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf.Resources.ItemImagesResource
Imports System.Windows
Imports System.Windows.Controls

Namespace Prilelia.Excelerator.Sage200.Finance
	Public Class DownloadBrowseFormBase

	End Class
End Namespace
