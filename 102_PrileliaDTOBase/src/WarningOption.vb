' Defines one choice for a warning: a serialised Id and override text, an IsDefault flag that is
' not serialised, and an OK id constant. Equality compares only Id and OverrideText.
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.prilelia.co.uk")>
Public Class WarningOption
    <DataMember> Public Property Id As String
    <DataMember> Public Property OverrideText As String

    Public Const OKId As String = "OK"

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim warn = TryCast(obj, WarningOption)
        If warn Is Nothing Then Return MyBase.Equals(obj)
        With DirectCast(warn, WarningOption)
            ' VB's <> treats Nothing as an empty string, so Nothing and empty text compare equal
            ' here.
            If .Id <> Me.Id Then Return False
            If .OverrideText <> Me.OverrideText Then Return False
        End With
        Return True
    End Function

    Public Property IsDefault As Boolean = False

    Sub New()

    End Sub

    Sub New(id As String, overrideText As String)
        Me.Id = id
        Me.OverrideText = overrideText
    End Sub

    ''' <summary>
    ''' Passes String.Empty as the text, so this option equals one built with the same id and empty
    ''' text.
    ''' </summary>
    Sub New(id As String)
        Me.New(id, String.Empty)
    End Sub
End Class
