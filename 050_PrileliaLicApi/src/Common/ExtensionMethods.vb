Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Threading.Tasks

Namespace Common

    Module ExtensionMethods

        ''' <summary>
        ''' Waits asynchronously for the process to exit.
        ''' </summary>
        ''' <param name="process">The process to wait for.</param>
        ''' <param name="cancellationToken">A cancellation token. If invoked, the task will return 
        ''' immediately as canceled.</param>
        ''' <returns>A Task representing waiting for the process to end.</returns>
        <Extension()>
        Public Function WaitForExitAsync(process As Process, Optional cancellationToken As CancellationToken = Nothing) As Task

            Dim tcs As New TaskCompletionSource(Of Object)
            process.EnableRaisingEvents = True
            AddHandler process.Exited, Sub(sender, args) tcs.TrySetResult(Nothing)
            If process.HasExited Then tcs.TrySetResult(Nothing)
            If cancellationToken <> Nothing Then _
            cancellationToken.Register(Sub() tcs.TrySetCanceled())
            Return tcs.Task

        End Function

    End Module

End Namespace
