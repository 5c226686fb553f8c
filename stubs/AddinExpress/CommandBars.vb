' Stand-in for Add-in Express (AddinExpress.MSO): command bars of the older Office menus and the
' context menus (a context menu names the host's bar it adds to, such as "Cell"). A host shows
' their visible controls and calls PerformClick on the one chosen.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace AddinExpress.MSO

    Public Enum ADXMsoButtonStyle
        adxMsoButtonAutomatic = 0
        adxMsoButtonIcon = 1
        adxMsoButtonCaption = 2
        adxMsoButtonIconAndCaption = 3
    End Enum

    Public Class ADXCommandBarControls
        Inherits Collection(Of ADXCommandBarControl)
    End Class

    Partial Public Class ADXCommandBar
        Inherits Component

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        Public Property CommandBarName As String = ""
        Public Property CommandBarTag As String = ""
        Public Property Description As String = ""
        Public Property SupportedApps As ADXOfficeHostApp
        Public Property Temporary As Boolean
        Public Property UpdateCounter As Integer
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public ReadOnly Property Controls As New ADXCommandBarControls
    End Class

    Partial Public Class ADXContextMenu
        Inherits ADXCommandBar

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property SupportedApp As ADXOfficeHostApp
    End Class

    Partial Public MustInherit Class ADXCommandBarControl
        Inherits Component

        Protected Sub New()
        End Sub

        Protected Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        ''' <summary>
        ''' These values are only stored in this stub, so a host sees a change when it next reads
        ''' them; in Add-in Express, setting Caption, Visible or Enabled updates the control already
        ''' in Office's command bar.
        ''' </summary>
        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property ControlTag As String = ""
        Public Property TooltipText As String = ""
        Public Property BeginGroup As Boolean
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
    End Class

    Partial Public Class ADXCommandBarButton
        Inherits ADXCommandBarControl

        Public Event Click(sender As Object)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property Style As ADXMsoButtonStyle = ADXMsoButtonStyle.adxMsoButtonAutomatic
        Public Property ImageList As ImageList
        Public Property Image As Integer = -1
        Public Property ImageTransparentColor As Color = Color.Transparent

        Public Sub PerformClick()
            ADXAddinModule.RunHandler(Sub() RaiseEvent Click(Me))
        End Sub
    End Class

    Partial Public Class ADXCommandBarPopup
        Inherits ADXCommandBarControl

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public ReadOnly Property Controls As New ADXCommandBarControls
    End Class
End Namespace
