' Extends the base browse contract with spreadsheet context: an index, the spreadsheet API, the
' current range metadata, a progress publisher, a program name and an offset inside the browse
' range.
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.SpreadsheetInterface

Namespace Prilelia.Excelerator.Browses
Public Interface IBrowse
    Inherits IBrowseBase

#Region " Public Properties "

    Property Index As Integer

    Property SpreadsheetIOAPI As SpreadsheetIOAPI
    Property CurrentRange As ExcelMetaDataField

    Property ProgressPublisher() As IProgressPublisher
    Property ProgramName As String
    Property OffsetInBrowseRange As Integer

#End Region ' Public Properties

End Interface
End Namespace
