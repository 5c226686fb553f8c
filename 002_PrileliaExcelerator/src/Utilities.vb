' Shared helpers: showing help through a replaceable static HelpProvider, a tolerance test for
' zero, and starting an external process whose exit code comes back through a task. HelpProvider
' must be assigned before ShowHelp for help to open; otherwise an information box is shown.
#Region " Imports "

Imports System.Threading

Imports Prilelia.Wpf

#End Region ' Imports

Namespace Prilelia.Excelerator

    Public Class Utilities

#Region " Public Properties "

        Public Shared Property HelpProvider As Core.IHelpProvider

#End Region ' Public Properties

#Region " Methods "

        Public Shared Sub ShowHelp(control As System.Windows.Forms.Control, fileName As String, navigationKey As String)
            If HelpProvider Is Nothing Then
                CustomMessage.ShowMessage("Help is not available.", "Help", MessageBoxIcon.Information, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
            Else
                HelpProvider.ShowHelp(control, fileName, navigationKey)

            End If
        End Sub

        ''' <summary>
        ''' Uses an absolute tolerance of 1e-10, so IsZero(1e-11) is True and IsZero(-1e-9) is
        ''' False. The result is a boxed Boolean.
        ''' </summary>
        Public Shared Function IsZero(num As Double) As Object
            Return Math.Abs(num) < 0.0000000001
        End Function

        ''' <summary>
        ''' The task completes with the exit code when the process exits, or is cancelled when the
        ''' token fires. A failure inside process.Start throws from this call itself, not through
        ''' the task.
        ''' </summary>
        Shared Function RunProcessAsync(fileName As String, cancelToken As CancellationToken) As Task(Of Integer)
            Dim tcs = New TaskCompletionSource(Of Integer)()

            Dim process = New System.Diagnostics.Process()
            Dim reg As CancellationTokenRegistration = cancelToken.Register(Sub()
                                                                                tcs.TrySetCanceled()
                                                                                process.Kill()
                                                                            End Sub)
            process.StartInfo.FileName = fileName
            ' Without EnableRaisingEvents the Exited handler never runs, and the task would never
            ' complete.
            process.EnableRaisingEvents = True
            process.StartInfo.CreateNoWindow = False
            AddHandler process.Exited, Sub(sender, args)
                                           reg.Dispose()
                                           tcs.TrySetResult(process.ExitCode)
                                           process.Dispose()
                                       End Sub

            process.Start()

            Return tcs.Task
        End Function

#End Region ' Methods

    End Class

End Namespace
