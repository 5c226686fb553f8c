' Abstract base for IExClientPlugin. Subclasses supply the caption, the assembly types and Run,
' while the tooltip defaults to empty. GetIconPath joins the overridable IconName to the folder of
' the assembly that defines the concrete plugin type, and returns empty when IconName is blank or
' whitespace.
Imports System.IO

Public MustInherit Class ExClientPlugin
    Implements IExClientPlugin

    Public MustOverride ReadOnly Property Caption As String Implements IExClientPlugin.Caption
    Public MustOverride ReadOnly Property AssemblyTypes As List(Of String) Implements IExClientPlugin.AssemblyTypes
    Public MustOverride Sub Run(apis As List(Of IExClientPluginApi)) Implements IExClientPlugin.Run

    Public Overridable ReadOnly Property Tooltip As String Implements IExClientPlugin.Tooltip
        Get
            Return String.Empty
        End Get
    End Property

    Private _IconName As String = ""

    Protected Overridable ReadOnly Property IconName As String
        Get
            Return _IconName
        End Get

    End Property

    Public Function GetIconPath() As String Implements IExClientPlugin.GetIconPath

        If String.IsNullOrWhiteSpace(Me.IconName) Then
            Return String.Empty
        Else
            ' For a plugin loaded from C:\Plugins\My.dll with IconName "run.png", this yields
            ' C:\Plugins\run.png.
            Return Path.GetDirectoryName(Me.GetType().Assembly.Location) + "\" + Me.IconName
        End If
    End Function
End Class
