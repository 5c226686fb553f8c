' Keeps four purchase order receipt options as booleans in a .NET configuration section, each
' stored in the section's indexer under its attribute name. CopyFrom copies all four values from
' another section through the same property setters.
Imports Prilelia.Excelerator.Configuration
Imports System.Configuration

Friend Class PORConfig

    Inherits configurationSection
    Implements ICopyFromAble(Of PORConfig)

    ''' <summary>
    ''' Unset, this option reads as True and ShowCommentsOnBrowse reads as False; the key string in
    ''' the getter and setter must match the attribute name exactly.
    ''' </summary>
    <configurationProperty("BrowseOnlyForSupplier", DefaultValue:="True")> _
    Public Property BrowseOnlyForSupplier() As Boolean
        Get
            Return CBool(Me("BrowseOnlyForSupplier"))
        End Get
        Set(ByVal Value As Boolean)
            Me("BrowseOnlyForSupplier") = Value
        End Set
    End Property

    <configurationProperty("ShowCommentsOnBrowse", DefaultValue:="False")> _
    Public Property ShowCommentsOnBrowse() As Boolean
        Get
            Return CBool(Me("ShowCommentsOnBrowse"))
        End Get
        Set(ByVal Value As Boolean)
            Me("ShowCommentsOnBrowse") = Value
        End Set
    End Property

    ''' <summary>
    ''' This option and BlankCarriesForward declare no DefaultValue, unlike the two options above.
    ''' </summary>
    <configurationProperty("LoadOrderOnEntry")> _
    Public Property LoadOrderOnEntry() As Boolean
        Get
            Return CBool(Me("LoadOrderOnEntry"))
        End Get
        Set(ByVal Value As Boolean)
            Me("LoadOrderOnEntry") = Value
        End Set
    End Property

    <configurationProperty("BlankCarriesForward")> _
    Public Property BlankCarriesForward() As Boolean
        Get
            Return CBool(Me("BlankCarriesForward"))
        End Get
        Set(ByVal Value As Boolean)
            Me("BlankCarriesForward") = Value
        End Set
    End Property
    ''' <summary>
    ''' Any option added to the class needs its own line here, or a copy leaves that option at its
    ''' old value.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As PORConfig) Implements ICopyFromAble(Of PORConfig).CopyFrom
        With source
            Me.BrowseOnlyForSupplier = .BrowseOnlyForSupplier
            Me.ShowCommentsOnBrowse = .ShowCommentsOnBrowse
            Me.LoadOrderOnEntry = .LoadOrderOnEntry
            Me.BlankCarriesForward = .BlankCarriesForward
        End With
    End Sub
End Class
