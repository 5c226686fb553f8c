Namespace Interfaces
''' <summary>
''' Nothing here fixes when Reset is called or what it restores.
''' </summary>
Public Interface IReset
	' Type may require resetting in certain circumstances
	Sub Reset()
End Interface
End Namespace
