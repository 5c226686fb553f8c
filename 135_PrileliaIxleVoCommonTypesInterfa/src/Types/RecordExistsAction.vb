Namespace Global.Prilelia.IxleVo.Common.Types
    ''' <summary>
    ''' What a save does with a record or batch that already exists. Reject is the default.
    ''' </summary>
    Public Enum RecordExistsAction
        Reject
        Append
        Overwrite
        ' The same actions under the names the ledgers use.
        NoChange = Reject
        InsertNew = Reject
        Amend = Overwrite
        UpdateExistingRecord = Append
        Replace = Overwrite
        Update = Overwrite
    End Enum
End Namespace
