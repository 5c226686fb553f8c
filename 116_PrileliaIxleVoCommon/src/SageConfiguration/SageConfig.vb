Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace SageConfiguration
    ''' <summary>
    ''' The configuration of the selected company: its system keys, read through Policy (the
    ''' company's system key DAO), and the facts about the installation that the object
    ''' definitions give (version, edition, local currency decimal places).
    ''' </summary>
    Public Class SageConfig
        Implements ISageConfiguration

        ''' <summary>
        ''' Policy has no default value. Every IPolicy member below forwards to it without a check,
        ''' so Policy must be set before any of them is called, or the call fails on a null
        ''' reference.
        ''' </summary>
        Public Property Policy As IPolicy Implements ISageConfiguration.Policy
        Public Property SageCompany As String Implements ISageConfiguration.SageCompany
        Public Property SageUserName As String Implements ISageConfiguration.SageUserName

        ''' <summary>The release of the ERP, for example "6".</summary>
        Public Property Version As String = "6"
        ''' <summary>The ERP release as a number; projects and table layouts depend on it.</summary>
        Public Property Sage500Version As Short = 6
        ''' <summary>
        ''' False unless set; the interface reads it through ISageConfiguration_IsSage1000.
        ''' </summary>
        Public Property IsSage1000 As Boolean
        ''' <summary>Decimal places of the local (base) currency.</summary>
        Public Property LocalDecimalPlaces As Integer = 2

        ''' <summary>
        ''' These explicit implementations expose the settable public properties as read-only
        ''' interface members. A value set through the class is therefore what interface callers
        ''' see.
        ''' </summary>
        Private ReadOnly Property ISageConfiguration_Version As String Implements ISageConfiguration.Version
            Get
                Return Version
            End Get
        End Property

        ''' <summary>
        ''' Kept apart from Version: setting Version to "7" leaves Sage500Version at 6 until it is
        ''' set too, and each interface member reports its own value.
        ''' </summary>
        Private ReadOnly Property ISageConfiguration_Sage500Version As Short Implements ISageConfiguration.Sage500Version
            Get
                Return Sage500Version
            End Get
        End Property

        Private ReadOnly Property ISageConfiguration_IsSage1000 As Boolean Implements ISageConfiguration.IsSage1000
            Get
                Return IsSage1000
            End Get
        End Property

        ''' <summary>
        ''' LocDp gives 2 unless LocalDecimalPlaces has been set.
        ''' </summary>
        Public Function LocDp() As Integer Implements ISageConfiguration.LocDp
            Return LocalDecimalPlaces
        End Function

        ''' <summary>
        ''' Exists and the getters below add nothing of their own. Key lookup, defaults and caching
        ''' are all Policy's, so SageConfig can stand wherever an IPolicy is expected.
        ''' </summary>
        Public Function Exists(systemKey As String) As Boolean Implements IPolicy.Exists
            Return Policy.Exists(systemKey)
        End Function

        Public Function GetString(key As String) As String Implements IPolicy.GetString
            Return Policy.GetString(key)
        End Function

        ''' <summary>
        ''' The default value is passed through unchanged; whether it is used is decided by Policy.
        ''' </summary>
        Public Function GetString(key As String, defaultvalue As String) As String Implements IPolicy.GetString
            Return Policy.GetString(key, defaultvalue)
        End Function

        ''' <summary>
        ''' Both keys go to Policy as given; how defaultKey is used is decided there.
        ''' </summary>
        Public Function GetStringDefaultToKey(key As String, defaultKey As String) As String Implements IPolicy.GetStringDefaultToKey
            Return Policy.GetStringDefaultToKey(key, defaultKey)
        End Function

        Public Function GetBool(key As String) As Boolean Implements IPolicy.GetBool
            Return Policy.GetBool(key)
        End Function

        Public Function GetBool(key As String, defaultvalue As Boolean) As Boolean Implements IPolicy.GetBool
            Return Policy.GetBool(key, defaultvalue)
        End Function

        Public Function GetShort(key As String) As Short Implements IPolicy.GetShort
            Return Policy.GetShort(key)
        End Function

        Public Function GetShort(key As String, defaultvalue As Short) As Short Implements IPolicy.GetShort
            Return Policy.GetShort(key, defaultvalue)
        End Function

        Public Function GetDouble(key As String) As Double Implements IPolicy.GetDouble
            Return Policy.GetDouble(key)
        End Function

        Public Function GetDouble(key As String, defaultvalue As Double) As Double Implements IPolicy.GetDouble
            Return Policy.GetDouble(key, defaultvalue)
        End Function

        ''' <summary>
        ''' Clears whatever Policy caches; SageConfig holds no cache of its own.
        ''' </summary>
        Public Sub ClearCache() Implements IPolicy.ClearCache
            Policy.ClearCache()
        End Sub
    End Class
End Namespace
