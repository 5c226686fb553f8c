''' <summary>
''' Envelope of an offline registration code: the registration of the licence type being
''' registered.
''' </summary>
Public Class RegistrationDto
    Public Property StandardRegistration As Standard.StandardRegistrationDto
    Public Property EnterpriseRegistration As Enterprise.EnterpriseRegistrationDto
End Class
