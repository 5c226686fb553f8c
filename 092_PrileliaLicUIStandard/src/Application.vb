Class Application
    Inherits System.Windows.Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' Builds a fresh AssemblyInfo on each read, describing the assembly that contains this
            ' code.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
