' Insert-only contract for NLjrnlkDDTO records.
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.GL
    Public Interface INLjrnlkDDAO
        Sub Insert(ByVal NLjrnlk As NLjrnlkDDTO)
    End Interface
End Namespace
