' Supplies the spreadsheet metadata as an ExcelBasicMetaData through one GetMetaData call.
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.Interfaces
Public Interface IExcelMetaDataSource

#Region " Public Methods "

    Function GetMetaData() As ExcelBasicMetaData

#End Region ' Public Methods

End Interface
End Namespace
