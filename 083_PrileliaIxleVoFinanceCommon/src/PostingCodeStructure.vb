' Validates a posting code with the base StructuredCode rules. When a cost-centre structure is
' configured, it splits the result into cost-centre and account parts, and CostCentre and
' AccountCode hold the split from the latest call.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Common.Cache

Public Class PostingCodeStructure : Inherits StructuredCode
    Implements IPostingCodeStructure

    Private _costCentreStruct As String
    Private _costCentre As String
    Private _accountCode As String

    Friend Sub New(ByVal postingCodeStructure As String, ByVal costCentreStruct As String)
        MyBase.New(postingCodeStructure)

        _costCentreStruct = costCentreStruct
    End Sub

    Public ReadOnly Property CostCentre As String Implements IPostingCodeStructure.CostCentre
        Get
            Return _costCentre
        End Get
    End Property

    Public ReadOnly Property AccountCode As String Implements IPostingCodeStructure.AccountCode
        Get
            Return _accountCode
        End Get
    End Property

    Public Overloads Function ValidateCode(ByRef postingCode As String) As String Implements IPostingCodeStructure.ValidateCode

        Dim structureCostCentre As StructuredCode = Nothing

        ' The split happens only when NLCCSTR is non-blank; its layout comes from the
        ' constructor's costCentreStruct.
        Dim costCentreConfig As String = SageConfig.GetString("NLCCSTR")
        If Not String.IsNullOrWhiteSpace(costCentreConfig) Then
            structureCostCentre = New StructuredCode(_costCentreStruct)
        End If

        Dim result As String = ValidateCode(postingCode, True)
        If structureCostCentre IsNot Nothing Then
            ' With CodeLength 3 and result "ABC-1234", "ABC" becomes the cost centre, the fourth
            ' character is skipped, and "1234" becomes the account code.
            _costCentre = result.Substring(0, structureCostCentre.CodeLength)
            _accountCode = result.Substring(structureCostCentre.CodeLength + 1)
        Else
            _costCentre = String.Empty
            _accountCode = result
        End If
        Return result
    End Function

End Class
