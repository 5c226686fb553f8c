''' <summary>
''' Updates an analysis code value, either with an item number or with the batch number alone; both
''' overloads return a Boolean.
''' </summary>
Public Interface IMultiCompanyAnalysisDAO

    Function UpdateAnalysisCode(analysisCodeValue As String, batchNo As String, itemNo As String) As Boolean

    Function UpdateAnalysisCode(analysisCodeValue As String, batchNo As String) As Boolean

End Interface
