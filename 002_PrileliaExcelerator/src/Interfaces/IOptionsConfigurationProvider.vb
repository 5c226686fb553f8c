' Reads and saves the application options section, holds the application name and a
' server-template switch, and offers lookups by key for strings, integers, doubles and Booleans.
Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.Interfaces
Public Interface IOptionsConfigurationProvider

    Property Options() As Configuration.ApplicationOptionsSection
    Sub Save(item As Configuration.ApplicationOptionsSection)

    Property ApplicationName As String
    Property UseServerTemplate As Boolean

    ''' <summary>
    ''' Each typed getter comes as two overloads: one takes only the key, the other also takes a
    ''' default value of the same type.
    ''' </summary>
    Function GetStringValue(key As String) As String
    Function GetStringValue(key As String, defaultVal As String) As String

    Function GetIntegerValue(key As String) As Integer
    Function GetIntegerValue(key As String, defaultVal As Integer) As Integer

    Function GetDoubleValue(key As String) As Double
    Function GetDoubleValue(key As String, defaultVal As Double) As Double

    Function GetBooleanValue(key As String) As Boolean
    Function GetBooleanValue(key As String, defaultVal As Boolean) As Boolean

End Interface

End Namespace
