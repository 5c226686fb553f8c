Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Common.Types

Partial Public MustInherit Class MasterExceleratorBase(Of TAPI As IMasterRecordAPI(Of TDTO), TDTO As MasterRecordDTO, _
   TList As {BusinessListBase(Of TDTO), New}, TBaseDTO As MasterRecordBaseDTO(Of TDTO, TList))

    ''' <summary>
    ''' The sheet read as one batch of the module's records, a record a row, with the module's
    ''' options; validate and save send it to the master API. AfterLoadSheet is raised with it.
    ''' </summary>
    Protected Overrides Function LoadSheet() As IMainBusinessObject
        Dim sheetData = SpreadsheetIOAPI.LoadSheet(Of TBaseDTO)()
        ' Record exists warnings are met before anything is saved; unchanged records, and the
        ' unchanged fields of a record, are validated only when asked for.
        sheetData.Prevalidate = OptionsConfigurationProvider.GetBooleanValue(RecordExistsOptionKey)
        sheetData.ValidateDirtyOnly = Not OptionsConfigurationProvider.GetBooleanValue(ValidateAllOptionKey)
        sheetData.IgnoreExistingValues = Not OptionsConfigurationProvider.GetBooleanValue(ValidateUnchangedFieldsOptionKey)
        sheetData.LowContention = OptionsConfigurationProvider.GetBooleanValue(LowContentionOption)
        RaiseEvent AfterLoadSheet(sheetData)
        Return sheetData
    End Function

End Class
