' Backs the dialog that recreates detail ranges with a new row count. TextResize holds the typed
' text. The OK command's can-execute check accepts only a whole number from 1 to 999999 and
' updates IsValid and ValidationText as it runs. Each change to TextResize raises
' CanExecuteChanged, so the check reruns on every edit. Executing OK records an OK result and
' calls CloseWindow, which must already be assigned. The constructor also sets the caption and a
' maximum form width of 700.
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf.Async
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf

Namespace Prilelia.Excelerator.Shared

    Public Class ResizeRangesViewModel
        Inherits ValidationViewModel

#Region "Private Members"

        Private _textResize As String
        Private _sheetNameTooltipText As String = "Enter the new range size"
        Private _labelContent As String = "Enter the new range size"
        Private _LabelPrompt As String = "This option will delete and recreate all detail ranges, using the enter number of rows as the new number of rows.  Ranges will be recreated with current settings (colour, headings etc)"

#End Region

#Region "Constructor"
        Public Sub New()

            Me.OKCommand = New RelayCommand(Sub(obj)
                                                Result = MessageBoxWindowResult.OK
                                                CloseWindow.Invoke()
                                            End Sub,
                                            Function(obj)
                                                ' Blank or whitespace-only text fails here, before
                                                ' any numeric conversion is tried.
                                                IsValid = Not String.IsNullOrWhiteSpace(TextResize)
                                                If Not IsValid Then
                                                    ValidationText = "Enter sheet name"
                                                ElseIf IsValid Then
                                                    Try
                                                        ' Comparing the Double with the rounded Integer
                                                        ' rejects fractions. For "2.5", CDbl gives 2.5 and
                                                        ' CInt rounds to 2, so the test fails. For "3.0",
                                                        ' both give 3, so it passes.
                                                        IsValid = (CDbl(TextResize) = CInt(TextResize))
                                                        ' This range check, with the whole-number check
                                                        ' above, decides validity. For
                                                        ' example, 0 and 1000000 both fail, while 1 and
                                                        ' 999999 pass.
                                                        IsValid = IsValid AndAlso Not (CInt(TextResize) < 1 Or CInt(TextResize) > 999999)
                                                        ValidationText = If(IsValid, String.Empty, "Invalid Value")
                                                    Catch ex As Exception
                                                        ' Text that cannot be converted, such as "abc", or a
                                                        ' number outside the Integer range makes CDbl or
                                                        ' CInt throw, and this handler turns that into an
                                                        ' ordinary validation failure.
                                                        IsValid = False
                                                        ValidationText = "Invalid Value"
                                                    End Try
                                                Else
                                                    ValidationText = String.Empty
                                                End If
                                                Return IsValid
                                            End Function)

            Caption = "Recreate/Resize Detail Ranges"
            FormMaxWidth = 700
        End Sub
#End Region

#Region "Public Properties"

        Public Property TextResize As String
            Get
                Return _textResize
            End Get
            Set(ByVal value As String)
                SetPropertyValue(value, _textResize, NameOf(TextResize))
                ' Re-evaluating the command after each edit keeps the OK button and the "Invalid
                ' Value" message in step with the text.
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
                Return _labelContent
            End Get
            Set(ByVal value As String)
                SetPropertyValue(value, _labelContent, NameOf(LabelContent))
            End Set
        End Property

        Public Property LabelPrompt As String
            Get
                Return _LabelPrompt
            End Get
            Set(ByVal value As String)
                SetPropertyValue(value, _LabelPrompt, NameOf(LabelPrompt))
            End Set
        End Property

#End Region

    End Class


End Namespace
