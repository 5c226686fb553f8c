' Exposes the codes of one kind from the shared code table as VAT types. Exist looks a code up
' under the fixed kind 006, while both GetData overloads take the kind from the caller and pass it
' to the base lookups.
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data
    Public Class VatTypeDAO
        Inherits CE.CECenacodeDAO
        Implements IVatTypeDAO

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overloads Function Exist(ByVal code As String) As Boolean Implements IVatTypeDAO.Exist
            Return Me.Exist("006", code)

        End Function

        Public Overloads Function GetData(ByVal kind As String) As System.Collections.Generic.List(Of CECenacodeDTO) Implements IVatTypeDAO.GetData
            Return Me.GetCodes(kind)
        End Function

        Public Overloads Function GetData(ByVal kind As String, ByVal code As String) As CECenacodeDTO Implements IVatTypeDAO.GetData
            Return MyBase.GetData(kind, code)
        End Function


    End Class
End Namespace
