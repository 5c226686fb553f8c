' Data-access base, built on DataHelper2, that shows its AdoTemplate under a second property name
' and keeps a counter required by ICacheDataAccessed.
Imports Spring.Data.Generic
Imports Common.Logging
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Framework.Data
Public Class MasterDataHelper
    Inherits DataHelper2
    Implements ICacheDataAccessed


    ''' <summary>
    ''' An alias for AdoTemplate: setting either property replaces the same template.
    ''' </summary>
    Public Property MasterAdoTemplate As AdoTemplate
        Get
            Return AdoTemplate
        End Get
        Set(value As AdoTemplate)
            AdoTemplate = value
        End Set
    End Property

#Region "ICacheDataAccessed"

    ''' <summary>
    ''' Only stored here. Nothing in this class increments the counter.
    ''' </summary>
    Private _dataAccessed As Integer

    Public Property DataAccessed As Integer Implements ICacheDataAccessed.DataAccessed
        Get
            Return _dataAccessed
        End Get
        Set(value As Integer)
            _dataAccessed = value
        End Set
    End Property

#End Region

End Class
