''' <summary>
''' The NL journals module's factory: its objects come from NLJournalsExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.NLJournals2/Prilelia.Excelerator.NLJournals2/NLJournalsExceleratorObjects.xml"
        End Get
    End Property
End Class
