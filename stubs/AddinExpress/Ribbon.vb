' Stand-in for Add-in Express (AddinExpress.MSO): ribbon components. A tab holds groups, a group
' holds buttons and drop-downs, a drop-down holds items. A host shows them and, when the user acts,
' calls PerformClick or SelectItem, which raise the control's event as Office's callback would.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace AddinExpress.MSO

    <Flags>
    Public Enum ADXRibbons
        adxrExcelWorkbook = 524288
    End Enum

    Public Enum ADXRibbonXControlSize
        adxrcxcsRegular = 0
        adxrcxcsLarge = 1
    End Enum

    ''' <summary>The control Office passes to ribbon callbacks.</summary>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Tag As String
        ReadOnly Property Context As Object
    End Interface

    Partial Public MustInherit Class ADXRibbonControl
        Inherits Component
        Implements IRibbonControl

        Private Shared _created As Integer
        Private _id As String

        Protected Sub New()
            _created += 1
            _id = "adxRibbonControl" & _created
        End Sub

        Protected Sub New(container As IContainer)
            Me.New()
            container?.Add(Me)
        End Sub

        Public Property Id As String Implements IRibbonControl.Id
            Get
                Return _id
            End Get
            Set(value As String)
                _id = value
            End Set
        End Property

        Public Property Tag As String = "" Implements IRibbonControl.Tag

        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
            Get
                ' In this stub Context is the host application, while Office passes the active
                ' window (an Excel Window in Excel) as a ribbon control's Context.
                Return ADXAddinModule.CurrentInstance?.HostApplication
            End Get
        End Property

        ''' <summary>
        ''' These values are only stored in this stub, and a host sees a change when it next reads
        ''' them; in Add-in Express, changing them makes Office redraw the ribbon control.
        ''' </summary>
        Public Property Caption As String = ""
        Public Property Description As String = ""
        Public Property ScreenTip As String = ""
        Public Property SuperTip As String = ""
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Ribbons As ADXRibbons = ADXRibbons.adxrExcelWorkbook

        Public ReadOnly Property AsRibbonItem As ADXRibbonItem
            Get
                Return TryCast(Me, ADXRibbonItem)
            End Get
        End Property
    End Class

    Public Class ADXRibbonControls
        Inherits Collection(Of ADXRibbonControl)
    End Class

    Partial Public Class ADXRibbonTab
        Inherits ADXRibbonControl

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public ReadOnly Property Controls As New ADXRibbonControls
    End Class

    Partial Public Class ADXRibbonGroup
        Inherits ADXRibbonControl

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public ReadOnly Property Controls As New ADXRibbonControls
        Public Property ImageList As ImageList
        Public Property Image As Integer = -1
        Public Property ImageTransparentColor As Color = Color.Transparent
    End Class

    Partial Public Class ADXRibbonButton
        Inherits ADXRibbonControl

        Public Event OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property ImageList As ImageList
        Public Property Image As Integer = -1
        Public Property ImageTransparentColor As Color = Color.Transparent
        Public Property Glyph As Image
        Public Property Size As ADXRibbonXControlSize = ADXRibbonXControlSize.adxrcxcsRegular
        Public Property ToggleButton As Boolean
        Public Property Pressed As Boolean

        ''' <summary>The user clicked the button; a toggle button flips Pressed first.</summary>
        Public Sub PerformClick()
            If ToggleButton Then Pressed = Not Pressed
            ADXAddinModule.RunHandler(Sub() RaiseEvent OnClick(Me, Me, Pressed))
        End Sub
    End Class

    Public Class ADXRibbonItems
        Inherits Collection(Of ADXRibbonItem)
    End Class

    Partial Public Class ADXRibbonCustomDropDown
        Inherits ADXRibbonControl

        Public Event OnAction(sender As Object, control As IRibbonControl, selectedId As String, selectedIndex As Integer)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public ReadOnly Property Items As New ADXRibbonItems
        Public Property SelectedItemId As String = ""
        Public Property SizeString As String = ""
        Public Property ImageList As ImageList
        Public Property Image As Integer = -1

        ''' <summary>The user picked the item at this index.</summary>
        Public Sub SelectItem(index As Integer)
            SelectedItemId = Items(index).Id
            ADXAddinModule.RunHandler(Sub() RaiseEvent OnAction(Me, Me, SelectedItemId, index))
        End Sub
    End Class

    Partial Public Class ADXRibbonDropDown
        Inherits ADXRibbonCustomDropDown

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Partial Public Class ADXRibbonItem
        Inherits ADXRibbonControl

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property ImageList As ImageList
        Public Property Image As Integer = -1
    End Class
End Namespace
