Imports System.Configuration
Imports Prilelia.IxleVo.Common.SageConfiguration

Namespace Configuration

''' <summary>
''' Typed wrapper over a configuration section. Each property reads and writes the base class's
''' keyed value store under the name given in its ConfigurationProperty attribute, so a rename must
''' change both together.
''' </summary>
Public Class ConnectionSection
    Inherits ConfigurationSection

    <ConfigurationProperty("SageConnection")> _
    Public Property SageConnectionConfig() As SageConnectionConfig
        Get
            Return DirectCast(Me("SageConnection"), SageConnectionConfig)
        End Get
        Set(ByVal value As SageConnectionConfig)
            Me("SageConnection") = value
        End Set
    End Property

    ''' <summary>
    ''' The default is written as the string "false"; the configuration system converts it to the
    ''' Boolean this property returns when the attribute is absent.
    ''' </summary>
    <ConfigurationProperty("UseMaster", DefaultValue:="false", IsRequired:=False)> _
    Public Property UseMaster() As Boolean
        Get
            Return CBool(Me("UseMaster"))
        End Get
        Set(ByVal value As Boolean)
            Me("UseMaster") = value
        End Set
    End Property

    <ConfigurationProperty("MasterConnection")> _
    Public Property MasterConnectionConfig() As DBConnectionDetails
        Get
            Return DirectCast(Me("MasterConnection"), DBConnectionDetails)
        End Get
        Set(ByVal value As DBConnectionDetails)
            Me("MasterConnection") = value
        End Set
    End Property

    <ConfigurationProperty("MasterCompanyName", DefaultValue:="", IsRequired:=False)> _
    Public Property MasterCompanyName() As String
        Get
            Return CStr(Me("MasterCompanyName"))
        End Get
        Set(ByVal value As String)
            Me("MasterCompanyName") = value
        End Set
    End Property

    ''' <summary>
    ''' Copies source into this section in place: the two nested elements keep their identity and
    ''' take the source's values through their own CopyFrom, while the scalar settings are simply
    ''' assigned. Source and both of its nested elements must be non-null.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As ConnectionSection)
        SageConnectionConfig.CopyFrom(source.SageConnectionConfig)
        Me.MasterConnectionConfig.CopyFrom(source.MasterConnectionConfig)
        Me.MasterCompanyName = source.MasterCompanyName
        Me.UseMaster = source.UseMaster
    End Sub

End Class

End Namespace
