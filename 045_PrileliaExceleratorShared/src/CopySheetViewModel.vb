' Backs a dialog that asks for a worksheet name. The OK command's can-execute check also acts as
' the validator: it requires a non-blank SheetName and sets IsValid and ValidationText as a side
' effect. The execute action records an OK result and closes the window. Setting SheetName raises
' CanExecuteChanged, so the check reruns and the button state and message follow each edit. The
' tooltip and label have defaults that a subclass can replace by assigning the properties after
' construction.
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf.Async
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf

Namespace Prilelia.Excelerator.Shared
    Public Class CopySheetViewModel
        Inherits ValidationViewModel
#Region "Private Members"

        Private _sheetName As String
        Private _sheetNameTooltipText As String = "Enter the name of the worksheet you would like to copy the Excelerator ranges from the current sheet to"
        Private _LabelContent As String = "Enter the name of the worksheet you would like to copy to"

#End Region

#Region "Constructor"
        Public Sub New()
            Me.OKCommand = New RelayCommand(Sub(obj)
                                                Result = MessageBoxWindowResult.OK
                                                ' CloseWindow is invoked directly, so it must be
                                                ' assigned before OK can execute, or this line
                                                ' throws a NullReferenceException.
                                                CloseWindow.Invoke()
                                            End Sub,
                                            Function(obj)
                                                ' IsNullOrWhiteSpace rejects Nothing, "" and text
                                                ' such as "   " alike, so a name made only of spaces
                                                ' never enables OK.
                                                IsValid = Not String.IsNullOrWhiteSpace(SheetName)
                                                If Not IsValid Then
                                                    ValidationText = "Enter sheet name"
                                                Else
                                                    ValidationText = String.Empty
                                                End If
                                                Return IsValid
                                            End Function)

        End Sub
#End Region

#Region "Public Properties"

        Public Property SheetName As String
            Get
                Return _sheetName
            End Get
            Set(ByVal value As String)
                SetPropertyValue(value, _sheetName, NameOf(SheetName))
                ' Raising the event after the value is stored makes the can-execute check read the
                ' new name, which refreshes IsValid and ValidationText for the edit just made.
                OKCommand.RaiseCanExecuteChanged()
            End Set
        End Property

        Public Property SheetNameTooltipText As String
            Get
                Return _sheetNameTooltipText
            End Get
            Set(ByVal value As String)
                SetPropertyValue(value, _sheetNameTooltipText, NameOf(SheetNameTooltipText))
            End Set
        End Property
        Public Property LabelContent As String
            Get
                Return _LabelContent
            End Get
            Set(ByVal value As String)
                SetPropertyValue(value, _LabelContent, NameOf(LabelContent))
            End Set
        End Property

#End Region

    End Class

End Namespace
