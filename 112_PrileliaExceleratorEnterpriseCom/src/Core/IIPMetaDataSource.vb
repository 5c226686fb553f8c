Imports Prilelia.IP.Types

Namespace Core

    ''' <summary>
    ''' Interface implemented by factories to contribute additional IP meta data to the core IP list
    ''' </summary>
    Public Interface IIPMetaDataSource

        ''' <summary>
        ''' Ranges returned here are added to the core IP list.
        ''' </summary>
        Function GetEnterpriseRangeList() As RangePermissionsList

    End Interface

End Namespace
