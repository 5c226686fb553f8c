Imports Prilelia.IxleVo.Finance.Types.GL

Namespace GL

    ''' <summary>
    ''' Base for the nominal codes browse: the posting codes and the short codes, each in a list of
    ''' its own, with code and description. GetData fills the two lists.
    ''' </summary>
    Public MustInherit Class NominalCodesBase

        Inherits MultipleBrowseBase(Of PostingCodeDownloadDTO, NLShortCodeDTO)

        Protected ReadOnly Property NlitemSource As New ItemSource(Of PostingCodeDownloadDTO)
        Protected ReadOnly Property ShortcodeItemSource As New ItemSource(Of NLShortCodeDTO)

        Protected Overrides Sub ConfigureBrowse()
            NlitemSource.Caption = "G /L Codes"
            NlitemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                ColumnFactoryT1.Create("Nominal Code", Function(x) x.Code),
                ColumnFactoryT1.Create("Description", Function(x) x.Description)}
            ShortcodeItemSource.Caption = "Short Codes"
            ShortcodeItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                ColumnFactoryT2.Create("Short Code", Function(x) x.ShortCode),
                ColumnFactoryT2.Create("Description", Function(x) x.Description)}
        End Sub

    End Class

End Namespace
