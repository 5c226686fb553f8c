''' <summary>
''' The budgets against actuals module's factory: its objects come from AnalyserExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.Analyser/Prilelia.Excelerator.Analyser/AnalyserExceleratorObjects.xml"
        End Get
    End Property
End Class
