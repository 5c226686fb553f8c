''' <summary>
''' Startup hook that is given an untyped excelerator object and exposes a list of assembly type
''' strings.
''' </summary>
Public Interface ICustomisationStartup

    Sub Initialise(ByVal excelerator As Object)
    ReadOnly Property AssemblyTypes As List(Of String)
End Interface
