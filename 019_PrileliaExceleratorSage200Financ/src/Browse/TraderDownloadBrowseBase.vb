' Generic base for download browses that adds a show-hidden toggle. GetBrowseForm installs
' ExtendedDownloadFormFactory, creates the form and subscribes OnValueChanged to its checkbox
' event. Each toggle stores the flag, rebuilds the data sources and pushes ItemSource back into
' the form. After results are copied, the clear option chosen on the download form is kept in
' DownloadClearOption.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.Browse
Imports Prilelia.Wpf.Assets
Imports System.ComponentModel

Namespace Prilelia.Excelerator.Sage200.Finance.Browse
	''' <summary>
	''' A base class for all style download Browses. 
	''' </summary>
	Public MustInherit Class TraderDownloadBrowseBase(Of T)
		Inherits SimpleBrowseBase(Of T)

		Private _CheckBoxTicked As Boolean
		Public Property CheckBoxTicked() As Boolean
			Get
				Return Me._CheckBoxTicked
			End Get
			Set(ByVal value As Boolean)
				Me._CheckBoxTicked = value
			End Set
		End Property

		Protected _downloadClearOption As DownloadClearOption
		Public ReadOnly Property DownloadClearOption As DownloadClearOption
			Get
				Return Me._downloadClearOption
			End Get
		End Property

		Private _Title As String
		Public Property Title() As String
			Get
				Return _Title
			End Get
			Set(ByVal value As String)
				_Title = value
			End Set
		End Property

		Public MustOverride Function CodeList() As List(Of String)

		Protected Overrides Function GetBrowseForm() As IBrowseForm
			If Me._browseForm Is Nothing Then
				Me.BrowseFormFactory = New ExtendedDownloadFormFactory

				Dim frm = Me.BrowseFormFactory.CreateBrowseForm()

				' Only a form that exposes the checkbox event gets OnValueChanged attached.
				If TypeOf frm Is IDownloadFormTrader Then
					AddHandler CType(frm, IDownloadFormTrader).CheckboxValueChanged, AddressOf OnValueChanged
					Return frm
				End If
			End If
			Return Me._browseForm
		End Function

		Private Sub OnValueChanged(checked As Boolean)
			' The flag is set before SetDataSources runs, so code that rebuilds the sources sees
			' the new value.
			Me.CheckBoxTicked = checked

			Me.SetDataSources()
			Me.BrowseForm.SetDataSource(Of T)(Me.ItemSource)
			Me.BrowseForm.RefreshData(Of T)(Me.ItemSource)
		End Sub

		Protected Overrides Sub InternalCopyResults()
			MyBase.InternalCopyResults()

			' If the form is not a DownloadForm, the previous clear option is left unchanged.
			Dim frm = TryCast(Me.BrowseForm, DownloadForm)
			If frm IsNot Nothing Then
				Me._downloadClearOption = frm.DownloadClearOption
			End If
		End Sub
	End Class
End Namespace
