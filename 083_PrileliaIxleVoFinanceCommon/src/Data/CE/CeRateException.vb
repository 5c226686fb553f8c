' Reports that a currency rate record identified by base, type and year was changed by another
' user after it was read.
Imports Prilelia.IxleVo.Common
Namespace Data.CE
    ''' <summary>
    ''' CeRateException 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CeRateException
        Inherits Spring.Dao.ConcurrencyFailureException

        Public Sub New(base As String, type As String, year As String)
            ' The message lists base, type and year in that order; a null argument raises
            ' NullReferenceException while the message is being built.
            MyBase.New(String.Format("The Currency Rate record ({0}/{1}/{2} you attempted to edit modified by another user after you got the original value. The edit operation was canceled ", base.ToString, type.ToString, year.ToString))
        End Sub
    End Class
End Namespace
