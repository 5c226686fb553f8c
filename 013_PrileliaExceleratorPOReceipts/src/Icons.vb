Option Explicit On
Option Strict On


Public Class Icons
    Inherits System.ComponentModel.Component

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            ' Adding itself to the container makes the container dispose it along with the rest.
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally runs the base disposal even if disposing the image list throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Icons))
        Me.imgIcon = New System.Windows.Forms.ImageList(Me.components)
        '
        'imgIcon
        '
        Me.imgIcon.ImageStream = CType(resources.GetObject("imgIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcon.TransparentColor = System.Drawing.Color.Transparent
        Me.imgIcon.Images.SetKeyName(0, "arrowright_green_16.png")
        Me.imgIcon.Images.SetKeyName(1, "stop_16.png")
        Me.imgIcon.Images.SetKeyName(2, "options-icon.png")

    End Sub
    ''' <summary>
    ''' Images are keyed by file name at indexes 0 to 2, and lookups by key depend on those names.
    ''' </summary>
    Friend WithEvents imgIcon As System.Windows.Forms.ImageList

End Class
