''' <summary>
''' Uses the same licence folder and load logic as the standard store, but a different XML file.
''' </summary>
Class Sage200FileLicenceStore
    Inherits StandardFileLicenceStore
    Private Const FileName = "Sage200Licences"

    Protected Overrides Function FullPath() As String
        Return LicencePath & FileName & ".xml"
    End Function


End Class
