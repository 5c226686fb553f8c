' Saves through the given spreadsheet IO for a file-save element and reference, and reports
' success as a Boolean.
Imports Prilelia.Excelerator.Configuration


Namespace Prilelia.Excelerator.Interfaces
Public Interface IFileSaveProvider

#Region " Public Methods "

    Function SaveToFile(fileSaveElement As FileSaveElement, reference As String, spreadsheetIo As Interfaces.ISpreadsheetIO) As Boolean

#End Region ' Public Methods

End Interface
End Namespace
