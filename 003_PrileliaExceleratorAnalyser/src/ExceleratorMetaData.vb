Imports Autofac
Imports Prilelia.Excelerator.Types.Interfaces

Partial Public Class Excelerator

    ''' <summary>The posting sheet's range under the cursor, where the browse is the posting sheet's.</summary>
    Private _postingExcelMeta As MetaData.ExcelMetaDataField

    ''' <summary>The sheet's ranges as the module's layout gives them (the module's metadata cache).</summary>
    Protected ReadOnly Property ExcelMetaData As Types.MetaData.ExcelMetaDataDTO
        Get
            Return ExcelMetaDataCache.GetData()
        End Get
    End Property

    ''' <summary>The full names of the sheet's ranges (the module's scope holds them).</summary>
    Protected ReadOnly Property RangeNames As IRangeNames
        Get
            Return ModuleScope.Resolve(Of IRangeNames)()
        End Get
    End Property
End Class
