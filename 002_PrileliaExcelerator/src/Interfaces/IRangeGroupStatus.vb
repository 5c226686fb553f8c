' Tracks the status of a group of ranges: which ranges exist, their sizes, validation errors and
' any discontinued properties found. A range is marked present with its metadata field and absent
' by property name. Existence can be tested with a typed lambda, a PropertyName or a plain string,
' and ranges can be checked for size against others of the same type.
Imports System.Linq.Expressions

Imports Prilelia.API.Types.MetaData
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.DTO.Base

Namespace Prilelia.Excelerator.Interfaces
''' <summary>
''' Interface for the RangeGroupStatus Provider
''' </summary>
Public Interface IRangeGroupStatus

#Region " Public Properties "

    ReadOnly Property ValidationErrors As List(Of ErrorMessageDTO)

    ReadOnly Property LargestRangeSize As Integer

    ReadOnly Property GroupSizes As Dictionary(Of Integer, Integer)

    ReadOnly Property StatusList As RangeStatusList

#End Region ' Public Properties

#Region " Public Methods "


    Sub UpdateRangeStatus(isRangesDone As Boolean)

    ''' <summary>
    ''' The expression overload lets callers name a property of T with a lambda, such as Function(x)
    ''' x.Name, instead of passing a string.
    ''' </summary>
    Function PropertyExists(Of T)(expression As Expression(Of Func(Of T, Object))) As Boolean
    Function PropertyExists(propertyName As PropertyName) As Boolean
    Function PropertyExists(propertyName As String) As Boolean

    Sub SetRangesStatus()

    Sub ResetRangeStatus()

    ''' <summary>
    ''' Marking present takes the whole metadata field, while marking absent needs only the
    ''' PropertyName.
    ''' </summary>
    Sub SetRangeExists(excelBasic As ExcelBasicMetaDataField)

    Sub SetRangeNotExists(propertyName As PropertyName)

    Sub ValidateRangeSize()

    Function GetRangeSizeOfSameType(propertyName As PropertyName) As Integer

    ReadOnly Property DiscontinuedPropertiesFound As List(Of DiscontinuedProperty)


    Function GetMultiLinePresentRange() As PropertyName

#End Region ' Public Methods

End Interface
End Namespace
