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

    ''' <summary>The posting sheets' spreadsheet works on the module's Excel.</summary>
    Public Overrides Function CreateExcelerator() As Core.ExceleratorBase
        Dim analyser = CType(MyBase.CreateExcelerator(), Excelerator)
        CType(analyser.CustomSpreadSheetObjProvider.SpreadsheetIO, ExcelInterface.ExcelSpreadsheetIO).CurrentApplication = analyser.CurrentApplication
        Return analyser
    End Function
End Class
