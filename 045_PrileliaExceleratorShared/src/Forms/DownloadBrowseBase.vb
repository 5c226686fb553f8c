Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Shared.Forms
Public MustInherit Class DownloadBrowseBase(Of T)
    Inherits SimpleBrowseBase(Of T)

    Private _downloadFormFactory As IBrowseFormFactory
    Public Property DownloadFormFactory As IBrowseFormFactory
      Get
         Return Me._downloadFormFactory
      End Get
      Set(ByVal Value As IBrowseFormFactory)
         Me._downloadFormFactory = Value
      End Set
   End Property

   ''' <summary>
   ''' This is Protected so subclasses can set it. InternalCopyResults updates it from a
   ''' DownloadForm.
   ''' </summary>
   Protected _downloadClearOption As DownloadClearOption
   Public ReadOnly Property DownloadClearOption As DownloadClearOption
      Get
         Return _downloadClearOption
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


   Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As T)
   End Sub


   Protected Overrides Sub InternalCopyResults()

      ' The base copy runs first and then the clear option is read.
      MyBase.InternalCopyResults()

      ' Only a DownloadForm carries a clear option. With any other form the previous value stays.
      If TypeOf BrowseForm Is DownloadForm Then
         Dim df As DownloadForm = BrowseForm
         _downloadClearOption = df.DownloadClearOption

      End If
   End Sub

   '''<summary>Browse specific - this specifies what happens when looking for an exact match by directly entering a value,
   '''rather than selecting one from the browse. It should return a list of items to be displayed in a prompt</summary>
   Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As IList(Of T)) As System.Collections.IList
      Return Nothing
   End Function


   Public Overrides Sub DisplayBrowse()

      ' A factory assigned by the caller is kept. DownloadForm is used only when none is set.
      If BrowseFormFactory Is Nothing Then
         BrowseFormFactory = New DownloadFormFactory
      End If

      MyBase.DisplayBrowse()

      BrowseForm.Title = Me.Title


   End Sub

   Public MustOverride Function CodeList() As List(Of String)
End Class
End Namespace
