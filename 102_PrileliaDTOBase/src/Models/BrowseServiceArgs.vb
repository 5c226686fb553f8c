Imports Prilelia.DTO.Base.Models

Namespace Models
    ''' <summary>
    ''' Base class for most BrowseService DTOs
    ''' </summary>
    Public Class BrowseServiceArgs
        Inherits TaskServiceArgs

        ''' <summary>
        ''' Starts False unless the caller sets it.
        ''' </summary>
        Public Property ForceRefresh As Boolean

    End Class

    ''' <summary>
    ''' Settings for browses
    ''' </summary>
    Public Class BrowseSaveSettingsArgs
        Inherits BrowseServiceArgs

        ''' <summary>
        ''' There is no parameterless constructor, so settings must be supplied when building these
        ''' args.
        ''' </summary>
        Sub New(settings As BrowseSettings)
            Me.BrowseSettings = settings
        End Sub
        Public Property BrowseSettings As BrowseSettings

    End Class

    ''' <summary>
    ''' Args for getting a page of data from cache
    ''' </summary>
    Public Class BrowseGetDataArgs
        Inherits BrowseServiceArgs

        Public Sub New()
        End Sub
        ''' <summary>
        ''' The list reference is stored, not copied.
        ''' </summary>
        Public Sub New(getTheseFields As List(Of String))
            _GetTheseFields = getTheseFields
        End Sub

        ''' <summary>
        ''' Chains so the fields are set before the codes. The other constructors leave
        ''' GetTheseCodes as Nothing.
        ''' </summary>
        Public Sub New(selectCodes As List(Of Object), getTheseFields As List(Of String))
            Me.New(getTheseFields)
            GetTheseCodes = selectCodes
        End Sub

        Public Property GetTheseFields As List(Of String)
        Public Property GetTheseCodes As List(Of Object)
    End Class

End Namespace
