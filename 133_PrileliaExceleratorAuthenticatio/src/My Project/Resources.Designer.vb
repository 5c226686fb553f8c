Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the images in Resources.resx (blank placeholders).
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Class Resources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Prilelia.Excelerator.Authentication.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property action_delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("action_delete"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Key_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Key_16x16"), System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
