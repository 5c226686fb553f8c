''' <summary>
''' Data transporter object encapsulate an email authoristion process properties    
''' </summary>
Public Class EmailAuthorisationDTO

    ''' <summary>
    ''' Carries one email authorisation request. Every value is a string, including LineNumber, and
    ''' nothing is trimmed or checked.
    ''' </summary>
    Public Property Key() As String
    Public Property UserID() As String
    Public Property RequisitionNumber() As String
    Public Property LineNumber() As String
    Public Property CompanyName() As String
    Public Property Password() As String

End Class
