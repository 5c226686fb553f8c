Imports Prilelia.DTO.Base.MetaData

Namespace Models

    ''' <summary>
    ''' Encapsulates all the information for data to be browsed upon
    ''' </summary>
    Public Class GetDataResult

        ''' <summary>
        ''' Neither property is set here, so both start as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Metadata is the set of data operations that can be peformed on the data set
        ''' for example based on the Data Type, the control type is derived
        ''' </summary>
        Public Property FieldMetaData As IList(Of BrowseMetadata)

        ''' <summary>
        ''' Browse Data is the actual set of data composed of rows that are browsed upon
        ''' Each row is composed of a list of fields which are unknown at compile time
        ''' </summary>
        Public Property BrowseData As IList(Of Object)

    End Class

End Namespace
