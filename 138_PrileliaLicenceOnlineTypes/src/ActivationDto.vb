''' <summary>
''' The activation the licence service signs and the licence file holds: one section per licence
''' type, Nothing where this computer has no activation of that type.
''' </summary>
Public Class ActivationDto
    Public Property StandardActivation As Standard.StandardActivationDto
    Public Property TerminalCitrixActivation As TerminalCitrix.TCActivationDto
    Public Property EnterpriseActivation As Enterprise.EnterpriseActivationDto
End Class
