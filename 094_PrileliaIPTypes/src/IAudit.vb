''' <summary>
''' Contract for objects that want to use AuditTrailDAO
''' </summary>
''' <remarks></remarks>
Public Interface IAudit
    Property UserID As String
    Property ServiceName As String
    Property ReferenceNo1 As String
    Property ReferenceNo2 As String
    Property [Event] As String
    Property Source As String
    ''' <summary>
    ''' Double is binary floating point, so decimal amounts such as 0.1 are not held exactly.
    ''' </summary>
    Property GrossValue As Double
    Property Company As String
    Property ReferenceNo3 As String
    Property MultiCompanyReferenceID As String
End Interface
