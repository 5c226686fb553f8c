Imports Prilelia.DTO.Base

Namespace Global.Prilelia.Sage200.Types

    ''' <summary>
    ''' Prints a module's documents or reports (through the printing program).
    ''' </summary>
    Public Interface IPrintingService

        Function PrintReport(moduleType As ModuleTypeEnum, printObject As Object, Optional layoutOut As String = "") As Boolean

    End Interface
End Namespace
