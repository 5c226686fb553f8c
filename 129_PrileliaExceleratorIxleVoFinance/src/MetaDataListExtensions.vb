Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports Prilelia.Excelerator.Types.MetaData

''' <summary>
''' The form in which the master sheets' metadata sources add their fields: everything after the
''' property may be left out (the field is then a header field of no group, headed by its
''' property's name).
''' </summary>
Public Module MetaDataListExtensions

    <Extension>
    Public Function Add(Of T)(list As ExcelBasicMetaDataList, expression As Expression(Of Func(Of T, Object)), Optional headerDetailInd As HeadDetailInd = HeadDetailInd.Header, Optional displayGroup As String = "", Optional overrideRangeHeading As String = Nothing) As ExcelBasicMetaDataField
        Dim field = list.Add(Of T)(expression, headerDetailInd, If(displayGroup, ""))
        If overrideRangeHeading IsNot Nothing Then field.RangeHeading = overrideRangeHeading
        Return field
    End Function

End Module
