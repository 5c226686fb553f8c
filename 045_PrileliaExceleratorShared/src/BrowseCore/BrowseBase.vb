' Shared state and progress-reporting helpers for browse implementations of IBrowse; callers set
' the properties before the browse runs.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.SpreadsheetInterface

Namespace Prilelia.Excelerator.Shared.BrowseCore
    Public MustInherit Class BrowseBase
        Implements Prilelia.Excelerator.Browses.IBrowse


        Public Property SpreadsheetIOAPI() As SpreadsheetIOAPI Implements Prilelia.Excelerator.Browses.IBrowse.SpreadsheetIOAPI
        Public Property Index() As Integer Implements Prilelia.Excelerator.Browses.IBrowse.Index
        Public Property UseMultiSelection() As Boolean Implements Prilelia.Excelerator.Browses.IBrowse.UseMultiSelection

        'The following parameters are optional before being called.  Although ProgramName is not and optional
        Public Property CurrentRange() As ExcelMetaDataField Implements Prilelia.Excelerator.Browses.IBrowse.CurrentRange
        ''' <summary>
        ''' Text already typed by the user, presumably used to prefilter the browse results.
        ''' </summary>
        Public Property EnteredValue() As String Implements Prilelia.Excelerator.Browses.IBrowse.EnteredValue
        Public Property DontFilterIfOneFound() As Boolean Implements Prilelia.Excelerator.Browses.IBrowse.DontFilterIfOneFound
        Public Property IsFastEntry() As Boolean Implements Prilelia.Excelerator.Browses.IBrowse.IsFastEntry
        Public Property ProgressPublisher() As Prilelia.DTO.Base.Interfaces.IProgressPublisher Implements Prilelia.Excelerator.Browses.IBrowse.ProgressPublisher
        Public Property ProgramName() As String Implements Prilelia.Excelerator.Browses.IBrowse.ProgramName
        Public Property OffsetInBrowseRange() As Integer Implements Prilelia.Excelerator.Browses.IBrowse.OffsetInBrowseRange

        ''' <summary>
        ''' ProgressPublisher is optional: with no publisher set, messages are simply dropped and no
        ''' error is raised.
        ''' </summary>
        Protected Overridable Sub PublishMessage(message As String)
            If ProgressPublisher IsNot Nothing Then
                ProgressPublisher.ProgressMessage(message)
            End If
        End Sub

        ''' <summary>
        ''' Same null guard as PublishMessage, so hiding progress is a no-op when no publisher is
        ''' attached.
        ''' </summary>
        Protected Overridable Sub HidePublishMessage()
            If ProgressPublisher IsNot Nothing Then
                ProgressPublisher.HideProgress()
            End If
        End Sub
    End Class
End Namespace
