' Stand-in for the Office core interop (Microsoft.Office.Core): the command bars an Office
' application owns, such as Excel's "Cell" context menu, with their controls. The host shows a
' bar's visible controls and calls Execute when one is chosen.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Enum MsoBarPosition
        msoBarLeft = 0
        msoBarTop = 1
        msoBarRight = 2
        msoBarBottom = 3
        msoBarFloating = 4
        msoBarPopup = 5
    End Enum

    ''' <summary>The application's command bars, found by name or by 1-based index.</summary>
    Partial Public Class CommandBars
        Implements IEnumerable

        Private ReadOnly _bars As New List(Of CommandBar)

        ''' <summary>Raised when the state of the controls may need refreshing (Office raises it
        ''' on selection and mode changes).</summary>
        Public Event OnUpdate()

        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    For Each bar In _bars
                        If String.Equals(bar.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return bar
                    Next
                    Throw New ArgumentException("No command bar named " & CStr(Index))
                End If
                Return _bars(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _bars.Count
            End Get
        End Property

        Public Function Add(Optional Name As Object = Nothing, Optional Position As Object = Nothing, Optional MenuBar As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBar
            Dim bar As New CommandBar(Me) With {.Name = If(Name Is Nothing, "Custom " & (_bars.Count + 1), CStr(Name))}
            If Position IsNot Nothing Then bar.Position = CType(Position, MsoBarPosition)
            _bars.Add(bar)
            Return bar
        End Function

        ''' <summary>Lets the owning application raise OnUpdate.</summary>
        Public Sub RaiseOnUpdate()
            RaiseEvent OnUpdate()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _bars.ToList().GetEnumerator()
        End Function
    End Class

    Partial Public Class CommandBar
        Friend Sub New(parent As CommandBars)
            Me.Parent = parent
            Controls = New CommandBarControls(Me)
        End Sub

        Public Property Name As String
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Position As MsoBarPosition = MsoBarPosition.msoBarPopup
        Public ReadOnly Property Parent As Object
        Public ReadOnly Property Controls As CommandBarControls

        ''' <summary>
        ''' Delete does nothing in this stub, so the bar stays in its collection and Count is
        ''' unchanged, unlike Office, where deleting a custom bar removes it.
        ''' </summary>
        Public Sub Delete()
        End Sub
    End Class

    ''' <summary>A bar's controls in display order, found by 1-based index or by caption.</summary>
    Partial Public Class CommandBarControls
        Implements IEnumerable

        Private ReadOnly _bar As CommandBar
        Friend ReadOnly List As New List(Of CommandBarControl)

        Friend Sub New(bar As CommandBar)
            _bar = bar
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As CommandBarControl
            Get
                If TypeOf Index Is String Then
                    Dim found = List.FirstOrDefault(Function(c) String.Equals(c.Caption, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New ArgumentException("No control " & CStr(Index))
                    Return found
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>Adds a control; Before is the 1-based position it is put at, otherwise it goes
        ''' last.</summary>
        Public Function Add(Optional Type As Object = Nothing, Optional Id As Object = Nothing, Optional Parameter As Object = Nothing, Optional Before As Object = Nothing, Optional Temporary As Object = Nothing) As CommandBarControl
            Dim kind = If(Type Is Nothing OrElse TypeOf Type Is Missing, MsoControlType.msoControlButton, CType(Type, MsoControlType))
            ' Only buttons can be added in this stub, while Office's Add also creates popups, edit
            ' boxes and combo boxes.
            If kind <> MsoControlType.msoControlButton Then Throw New COMException("Only buttons can be added to this command bar.")
            Dim control As New CommandBarButton With {.Parent = _bar, .Parameter = If(Parameter Is Nothing OrElse TypeOf Parameter Is Missing, "", CStr(Parameter))}
            If Id IsNot Nothing AndAlso Not TypeOf Id Is Missing Then control.Id = CInt(Id)
            If Before Is Nothing OrElse TypeOf Before Is Missing Then
                List.Add(control)
            Else
                List.Insert(Math.Min(Math.Max(CInt(Before) - 1, 0), List.Count), control)
            End If
            Return control
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Partial Public Class CommandBarControl
        Public Property Caption As String = ""
        Public Property Tag As String = ""
        Public Property TooltipText As String = ""
        Public Property Parameter As String = ""
        Public Property OnAction As String = ""
        Public Property BeginGroup As Boolean
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Id As Integer = 1
        Public Property Parent As CommandBar

        Public ReadOnly Property Index As Integer
            Get
                Return Parent.Controls.List.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub Delete(Optional Temporary As Object = Nothing)
            Parent.Controls.List.Remove(Me)
        End Sub

        ''' <summary>Runs the control as if it were clicked.</summary>
        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

    Partial Public Class _CommandBarButton
        Inherits CommandBarControl
        Public Property Style As MsoButtonStyle = MsoButtonStyle.msoButtonAutomatic
        Public Property FaceId As Integer
        Public Property State As Integer
    End Class

    Partial Public Class CommandBarButton
        Inherits _CommandBarButton

        Public Event Click As _CommandBarButtonEvents_ClickEventHandler

        ''' <summary>
        ''' Unlike Office, where Execute runs the control's built-in action or its OnAction macro,
        ''' this stub's only action is raising Click, and a handler setting CancelDefault changes
        ''' nothing.
        ''' </summary>
        Public Overrides Sub Execute()
            Dim cancel As Boolean
            RaiseEvent Click(Me, cancel)
        End Sub
    End Class
End Namespace
