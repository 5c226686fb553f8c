Namespace Interfaces
Public Interface ILicenceApp
    Function IsLicensed() As Boolean

    ''' <summary>
    ''' Checks that the system is licensed (prompts for initial registration / installation only)
    ''' NB CheckLicense should be called initially from your start-up form:
    ''' </summary>
    Function CheckLicense() As Boolean


    ReadOnly Property IsDemoLicence() As Boolean


    ''' <summary>
    ''' Set to True if we are using the Alternate (Network) licence file
    ''' </summary>
    Property UseAlternatePath() As Boolean

    ''' <summary>
    ''' Set to True if we are performing registry licence checks (should self discover)
    ''' </summary>
    Property UseRegistry() As Boolean

    ''' <summary>
    ''' The current path used for the Alternate (Network) licence file
    ''' </summary>
    Property AlternatePath() As String


    ReadOnly Property Product() As String


    ''' <summary>
    ''' Override the defined Computer Name for terminal servers etc.
    ''' </summary>
    Property OverrideComputerID() As Integer

    Property LicenseMethod() As String


    ReadOnly Property IsRegistered() As Boolean


    ReadOnly Property IsExpired() As Boolean

    ReadOnly Property IsClockTurnedBack() As Boolean

    ReadOnly Property ExpiryDate() As Date

    ''' <summary>
    ''' The current computer's position in the allowed computer numbers
    ''' </summary>
    ReadOnly Property ComputerNumber() As Integer


    ReadOnly Property SessionCode() As Integer

    ReadOnly Property TerminalServicesRequired() As Boolean

    ''' <summary>
    ''' A count of users, held separately from ComputerNumber, which gives this machine's position.
    ''' </summary>
    Function GetAllowedUsersCount() As Integer

    Sub CheckStatus()

    ''' <summary>
    ''' The codes are ByRef, so an implementation can write new values back to the caller.
    ''' </summary>
    Sub ApplyTrigger(ByRef activationCode1 As Integer, ByRef activationCode2 As Integer)

    ''' <summary>
    ''' The caller supplies the computer ID and session code in place of the instance's own.
    ''' </summary>
    Sub ApplyTrigger(ByRef activationCode1 As Integer, ByRef activationCode2 As Integer, thisComputerID As Integer, thisSessionCode As Integer)

End Interface
End Namespace
