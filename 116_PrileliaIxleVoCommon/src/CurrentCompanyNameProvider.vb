' Returns the current company name by reading the CODCOMPANY key from SageConfig, which must be
' assigned before the method is called.
Imports System
Imports System.Data
Imports System.Text
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common.Types.Interfaces

Public Class CurrentCompanyNameProvider
    Implements ICurrentCompanyNameProvider


    Public Function GetCurrentCompanyName() As String Implements ICurrentCompanyNameProvider.GetCurrentCompanyName
        Return SageConfig.GetString("CODCOMPANY")
    End Function

    Public Property SageConfig As ISageConfiguration

End Class
