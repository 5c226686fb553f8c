Namespace Common.Service
	''' <summary>
	''' A class to unlicence this machine and set the status so the app will not uncrypt
	''' during the current session and will open a registration dialog on the next
	''' app session.<br/>
	''' This implementation does nothing.
	''' </summary>
	Public Class IdentityUnregister
		Implements IUnregister

		''' <summary>
		''' Empty: no licence state is changed and no service is called.
		''' </summary>
		Public Sub Unregister() Implements IUnregister.Unregister
		End Sub

		Public Async Function UnregisterAsync() As Task Implements IUnregister.UnregisterAsync
			' Awaits an already completed task, so the returned task finishes without doing any
			' work.
			Await Task.FromResult(True)
		End Function

	End Class
End Namespace
