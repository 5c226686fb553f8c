' Confirms that a job code and an expense code both exist and that the expense code's Kind equals
' the given kind. Each failure throws its own validation exception; JobCostingDAO must be set
' first.
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Namespace Validation
Public Class JobCostingValidator

    Private _jobCostingDAO As Prilelia.IxleVo.Finance.Common.Data.JC.IJobCostingDAO
    Public Property JobCostingDAO() As Prilelia.IxleVo.Finance.Common.Data.JC.IJobCostingDAO
        Get
            Return _jobCostingDAO
        End Get
        Set(ByVal value As Prilelia.IxleVo.Finance.Common.Data.JC.IJobCostingDAO)
            _jobCostingDAO = value
        End Set
    End Property

    Public Function Validate(jobcode As String, expensecode As String, kind As String) As Boolean
        Dim valid As Boolean = True
        Dim job As Types.JobCostingDTO = JobCostingDAO.GetJobCode(jobcode)
        If job Is Nothing Then
            Throw New InvalidJobCodeValidationException(" Job Code " + jobcode + " not found ")
        End If
        job = Nothing
        job = JobCostingDAO.GetExpenseCode(expensecode)
        If job Is Nothing Then
            Throw New InvalidExpenseCodeValidationException(" Expense Code " + expensecode + " not found ")
        End If
        ' This is an exact string comparison. The method never returns False, so a caller sees
        ' either True or an exception.
        If Not job.Kind = kind Then
            Throw New InvalidExpenseCodeInvalidTypeValidationException(" Expense Code " + expensecode + " has invalid type ")
        End If

        Return valid
    End Function

End Class
End Namespace
