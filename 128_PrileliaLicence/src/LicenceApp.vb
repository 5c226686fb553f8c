Imports Prilelia.API.Types.Interfaces
Imports Microsoft.Win32

''' <summary>
''' An abstract base class defining the minimum interface that should be implemented
''' by Prilelia applications that need a licence
''' </summary>
''' <remarks>The open() method is suggest that gets called first in an overriding method
''' to gain access to the licence and actually set the seed, password and checks are not done here
''' as it cannot be guaranteed to be the same between products, unless you are using Prilelia specific
''' API without writing your own levels for protection, see ApplicationLicence </remarks>
Partial Public MustInherit Class LicenceApp
    Implements ILicenceApp, IAPILicence
    ''' <summary>
    ''' Base constructor
    ''' </summary>
    ''' <param name="licencePath">The path to the licence file</param>
    ''' <remarks>Constructor is put here for convenience to force the path
    ''' to be passed in</remarks>
    Public Sub New(licencePath As String)
        ' MyClass.New runs the parameterless constructor, which is Friend, so derived classes
        ' outside this assembly must pass a path.
        MyClass.New()
        _licencePath = licencePath
    End Sub

    Friend Sub New()
    End Sub
    ''' <summary>
    ''' An event that occurs when an activation
    ''' process is took place, and a change occurs as part of that activation process
    ''' </summary>
    ''' <remarks>Thhis end point can be used 
    ''' by the calling application for logging etc. The message is a meaningful human 
    ''' readable status, not the message define in prilelia.dlls.codeMessages</remarks>
    Public Event StatusChangeMessage(ByRef message As String)
    ''' <summary>
    ''' Flag to indicate if this application can use registry settings for level 9 copy protection aliases
    ''' </summary>
    ''' <remarks> if a Windows 9x registry is preferred there is a mode to level 9 that allows it
    ''' for now however this is not used, but can be made to work with firther testing.</remarks>
    Public Property UseRegistryForAlias() As Boolean
        Get
            Return _useRegistryForAlias
        End Get
        Set(ByVal value As Boolean)
            _useRegistryForAlias = value
        End Set
    End Property
    ''' <summary>
    ''' Flag to indicate that the licence details have been loaded already and Don't reload them 
    ''' </summary>
    ''' <remarks>Certain applications have the TS flag
    ''' actually compiled into the code so never need to look it up
    ''' these applications should set DontLoadSettings=true</remarks>

    Public Property DontLoadSettings() As Boolean
        Get
            Return _dontLoadSettings
        End Get
        Set(ByVal value As Boolean)
            _dontLoadSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Additional information message loaded each time the checkstatus method is called
    ''' </summary>
    Public Property ExtraInfoMessage1() As String
        Get
            Return _extraInfoMessage1
        End Get
        Set(ByVal value As String)
            _extraInfoMessage1 = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True if the application licence has already been activated for Terminal Services
    ''' </summary>
    Public ReadOnly Property TerminalServicesLicensed() As Boolean
        Get
            Return _terminalServicesLicensed
        End Get
    End Property
    ''' <summary>
    ''' Generates a random session code if it has not already been done and saves it in the 
    ''' LF file as a user variable
    ''' </summary>
    ''' <remarks>Session codes used to ensure applications do not lock up due to
    ''' re-encrytion, and to prevent loop applying of the same trigger</remarks>
    ReadOnly Property SessionCode() As Integer Implements ILicenceApp.SessionCode
        Get
            ' Zero means no session code yet. Reading this property can therefore write a new code
            ' into slot 13 of the open licence, so it needs a valid handle.
            If _UserNumber(4) = 0 Then
                ResetSessionCode()
            End If
            Return _UserNumber(4)
        End Get
    End Property
    ''' <summary>
    ''' Prilelia computer number or level 9 password
    ''' </summary>
    ReadOnly Property ComputerNumber() As Integer Implements ILicenceApp.ComputerNumber
        Get
            Return _computerNumber
        End Get
    End Property
    ''' <summary>
    ''' The Terminal services status for the current application for the current licence
    ''' </summary>
    Public ReadOnly Property TerminalServicesRequired() As Boolean Implements ILicenceApp.TerminalServicesRequired
        Get
            Return _terminalServicesRequired
        End Get
    End Property

    ''' <summary>
    ''' The Prilelia licence method used to activate this application
    ''' </summary>
    ''' <remarks>there are currenty three licence types used
    ''' A, B and C. The licence location and file path elemnts are called
    ''' &rdquo;Licence Method&rdquo; or &rdquo;Licence Type&rdquo;
    ''' Description of licence Method and location is;
    ''' A = Licence File in Office folder
    ''' B = Licence in Office Alias
    ''' C = Licence in Registry
    ''' D = Terminal Server 2012 licence (this is used along another type)
    ''' </remarks>
    Public Property LicenseMethod() As String Implements ILicenceApp.LicenseMethod
        Get
            Return _licenseMethod

        End Get
        Set(ByVal value As String)
            _licenseMethod = value
            'Fallback if anything gets missed here
            GetCompNo()
        End Set
    End Property
    ''' <summary>
    ''' The path of the custom licence file for the path where it is stored
    ''' </summary>
    Public Property AlternatePath() As String Implements ILicenceApp.AlternatePath
        Get
            Return _alternatePath

        End Get
        Set(ByVal value As String)
            _alternatePath = value

        End Set
    End Property
    ''' <summary>
    ''' Flag to indicate that a different path for the licence file is to be used and not just a set path
    ''' This is a Terminal Server Fix
    ''' </summary>
    Public Property UseAlternatePath() As Boolean Implements ILicenceApp.UseAlternatePath
        Get
            Return _useAlternatePath

        End Get
        Set(ByVal value As Boolean)
            _useAlternatePath = value

        End Set
    End Property
    ''' <summary>
    ''' The flag that indicates if the Prilelia licence method is either B or C
    ''' </summary>
    Public Property UseRegistry() As Boolean Implements ILicenceApp.UseRegistry
        Get
            Return _useRegistry

        End Get
        Set(ByVal value As Boolean)
            _useRegistry = value
        End Set
    End Property
    ''' <summary>
    ''' Flag to indicate if the current application licence contains an expired payment
    ''' </summary>
    Public ReadOnly Property IsExpired() As Boolean Implements ILicenceApp.IsExpired
        Get
            Return _isExpired
        End Get
    End Property
    ''' <summary>
    ''' Flag to indicate if the current application licence has been registered and activated
    ''' </summary>
    Public ReadOnly Property IsRegistered() As Boolean Implements ILicenceApp.IsRegistered
        Get
            Return _isRegistered
        End Get
    End Property


    ''' <summary>
    ''' The seed used to generate the encrytion calculations by the Prilelia license generater
    ''' </summary>
    Protected Overridable ReadOnly Property Seed2 As Integer
        Get
            Return _seed2
        End Get
    End Property

    ''' <summary>
    ''' The full path of the licence file
    ''' </summary>
    ''' <remarks>Calculated from applications <see cref="LicencePath">Licence Path</see> property lookup,
    ''' the application <see cref="Product">Product</see> property and the licence mode</remarks>
    Private _fullLicencePath As String = ""
    ''' <summary>
    ''' The path to the licence file
    ''' </summary>
    Private _licencePath As String = ""
    ''' <summary>
    ''' The current user number storage - used to store the session code
    ''' </summary>
    Private _UserNumber(4) As Integer
    ''' <summary>
    ''' The password used to read and write licence files
    ''' </summary>
    ''' <remarks>Calculated from applications <see cref="Product">Product</see> property</remarks>
    Private _password As String = ""
    ''' <summary>
    ''' If the licence is not already registered on this computer, then return this string
    ''' </summary>
    ''' <remarks>overriden by registered property in implementing application</remarks>
    Private _overrideNotLicensedMessage As String = ""
    ''' <summary>
    ''' The default name for application licence files
    ''' </summary>
    ''' <remarks> Product.lf</remarks>
    Private _licenceFileName As String = ""
    ''' <summary>
    ''' The alternate path used for Terminal Servers
    ''' </summary>
    Private _alternatePath As String = ""
    ''' <summary>
    ''' The licence method letter
    ''' </summary>
    Private _licenseMethod As String = ""
    ''' <summary>
    ''' Extra information to be added when checkstatus is called
    ''' </summary>
    Private _extraInfoMessage1 As String = ""
    ''' <summary>
    ''' A secondary seed used in generating our encrypted activation codes
    ''' </summary>
    Private ReadOnly _seed2 As Integer = 123
    ''' <summary>
    ''' Boolean flag to indicate if the licence file is invalid and 
    ''' cannot be read or written to
    ''' </summary>
    Private _isBadFile As Boolean
    ''' <summary>
    ''' Computernumber stored for this computerid also used for Level 9 passwords
    ''' </summary>
    Private _computerNumber As Integer

    Private _useRegistryForAlias As Boolean = False
    ''' <summary>
    ''' The name of the licence file
    ''' </summary>
    ''' <returns>If the value is not set, the product name is used</returns>
    ''' <value>Default is product.lf</value>
    Public Property LicenceFileName() As String
        Get
            If String.IsNullOrEmpty(_licenceFileName) Then
                ' For example, the product "MyAddin" gives "MyAddin.lf".
                Return String.Concat(Product, ".lf")   'default
            End If
            Return _licenceFileName
        End Get
        Set(ByVal value As String)
            _licenceFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Attribute to define if the supplied computer is an Algorith 3 (Excelerator) check
    ''' </summary>
    Public Property IsExcelerator() As Boolean Implements IAPILicence.IsExcelerator
        Get
            Return _isExcelerator
        End Get
        Set(ByVal value As Boolean)
            _isExcelerator = value
        End Set
    End Property
    Private _isExcelerator As Boolean
    ''' <summary>
    ''' Boolean result to indicate if the current active licence is a DEMO one
    ''' </summary>
    Public ReadOnly Property IsDemoLicence() As Boolean Implements ILicenceApp.IsDemoLicence, IAPILicence.IsDemoLicence
        Get
            Return _isDemoLicence
        End Get
    End Property
    Private _isDemoLicence As Boolean
    ''' <summary>
    ''' Boolean result to check if the date stored in the licence 
    ''' is before the date it was first registered
    ''' </summary>
    Public ReadOnly Property IsClockTurnedBack() As Boolean Implements ILicenceApp.IsClockTurnedBack
        Get
            Return _isClockTurnedBack
        End Get
    End Property
    Private _isClockTurnedBack As Boolean

    Private _terminalServicesLicensed As Boolean
    ''' <summary>
    ''' The current expiry date of the payment stored in the licencce
    ''' if not set returns January 1st 2000
    ''' </summary>
    ''' <remarks>Only updated as part of the <see cref="CheckStatus">CheckStatus</see> command</remarks>
    Public ReadOnly Property ExpiryDate() As DateTime Implements ILicenceApp.ExpiryDate
        Get
            Return _expiryDate
        End Get
    End Property
    Private _expiryDate As DateTime
    ''' <summary>
    ''' Override the message display if the application is not registered
    ''' </summary>
    ''' <remarks>!! Not used Yet!!</remarks>
    Public Property OverrideNotLicensedMessage() As String
        Get
            Return _overrideNotLicensedMessage
        End Get
        Set(ByVal value As String)
            _overrideNotLicensedMessage = value
        End Set
    End Property
    ''' <summary>
    ''' Override the current computerID in the licence with this
    ''' </summary>
    ''' <remarks>just disables all the licence code and sets RegisteredOnThisComputer to true</remarks>
    Public Property OverrideComputerID() As Integer Implements ILicenceApp.OverrideComputerID
        Get
            Return _overrideComputerID
        End Get
        Set(ByVal value As Integer)
            _overrideComputerID = value
        End Set
    End Property
    Dim _overrideComputerID As Integer


    ''' <summary>
    ''' Sets the LicenceFullPath property without doing any
    ''' computations on it as in the LicencePath Property
    ''' </summary>
    ''' <remarks>Set the full path to the licence file</remarks>
    ''' <value>Path of licence file</value>
    Friend WriteOnly Property LicencePath() As String
        Set(ByVal Value As String)
            _licencePath = Value
        End Set
    End Property
    Private _isExpired As Boolean
    Private _isRegistered As Boolean

#Region " Class Properties"
    ''' <summary>
    ''' Saves the session code in the 
    ''' LF file as a user variable
    ''' </summary>
    ''' <remarks>Session codes used to ensure applications do not lock up due to
    ''' re-encrytion, and to prevent loop applying of the same trigger</remarks>
    Private Sub SaveSessionCode()
        ' This needs the handle opened by CheckLicense; slot 13 is the same slot read into
        ' _UserNumber(4).
        pp_setvarnum(_fHandle, 13, _UserNumber(4))
    End Sub
    ''' <summary>
    ''' Saves a randomized session code to the licence file as a user variable
    ''' </summary>
    ''' <remarks>DO NOT USE - has serious flaw in that everytime its called
    ''' it invalidates a valid activation code</remarks>
    Private Sub ResetSessionCode()
        _UserNumber(4) = pp_cenum()
        SaveSessionCode()
    End Sub
    ''' <summary>
    ''' Used to access the user numbers stored in the licence array
    ''' </summary>
    ''' <param name="idx"></param>
    ''' <returns>Integer user number</returns>
    ''' <remarks>This code is a legcy code</remarks>
    Public Function UserNumber(ByRef idx As Integer) As Integer
        ' idx must be 0 to 4, where index 4 holds the session code; any other index throws
        ' IndexOutOfRangeException.
        Return _UserNumber(idx)
    End Function
    ''' <summary>
    ''' Boolean flag that checks if the no alias variable has been set 
    ''' in the Level 9 password
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public ReadOnly Property NoAlias() As Boolean
        Get
            Return _NoAlias
        End Get
    End Property
    ''' <summary>
    ''' This calculates if the current application is licenced for use on the current
    ''' computer
    ''' </summary>
    ''' <returns>True if a valid and registered user type.</returns>
    ''' <remarks>First does <see cref="CheckLicense">Checklicense()</see> before calculating return value</remarks>
    Public Function IsLicensed() As Boolean Implements ILicenceApp.IsLicensed
        'client includes demo version.
        Return (IsRegistered And Not IsExpired And Not IsClockTurnedBack And Not _terminalServicesRequired)
    End Function
    ''' <summary>
    ''' Check the status of the licence and save the status flags
    ''' </summary>
    ''' <returns>If the appplication licence IsLicensed</returns>
    ''' <remarks>This command checks the licence file given in the <Seealso cref="LicencePath">LicencePath</Seealso> property
    ''' and first checks IsLicensed before refreshing the status of the following properties:
    ''' <list>
    ''' <item><see cref="IsExpired">IsExpired</see></item>
    ''' <item><see cref="IsDemoLicence">IsDemoLicence</see></item>
    ''' <item><see cref="IsRegistered">IsRegistered</see></item>
    ''' <item><see cref="IsClockTurnedBack">IsClockTurnedBack</see></item>
    ''' <item><see cref="TerminalServicesLicensed">TerminalServicesLicensed</see></item>
    ''' <item><see cref="TerminalServicesRequired">TerminalServicesRequired</see></item>
    ''' <item><see cref="ExpiryDate">ExpiryDate</see></item>
    ''' </list>
    ''' </remarks>
    Public Function CheckLicense() As Boolean Implements ILicenceApp.CheckLicense, IAPILicence.CheckLicense
        Dim tempPath As String
        Dim aliasFilePath As String = ""

        'open file handle
        'set handle to read-only
        'Always use the standard license file when checking status - otherwise  'we can never change the licensing _method
        If (pp_libtest(1379302129) = 5660043) = False Then
            Throw New Prilelia.API.Types.Licence.LicenceException("Invalid licence definition")
        End If

        ' The file password is the product name lower-cased and reversed. For example, "MyAddin"
        ' becomes "niddaym".
        Dim Reverse() As Char
        Reverse = Product.ToLower.ToCharArray
        Array.Reverse(Reverse)
        _password = New String(Reverse)
        ' SetLicenceFileSettings must run before GetCompNo, because GetCompNo needs both the
        ' licence method and _fullLicencePath.
        SetLicenceFileSettings()
        GetCompNo()

        Dim result As Integer
        ' Mode 2 goes with the registry-style ":LM:" path and mode 1 with a file path; the two
        ' must match _useRegistry.
        result = pp_lfopen(_fullLicencePath, 8, IIf(_useRegistry, 2, 1), _password, _fHandle)
        CheckError(result)

        aliasFilePath = AliasPath()
        Dim tempUseRegistryForAlias As Boolean = UseRegistryForAlias
        ' An alias file found under SystemRoot takes precedence over UseRegistryForAlias.
        If FileExists(aliasFilePath) Then
            tempUseRegistryForAlias = False
        End If

        ' The registry alias uses the LicenseDup value, next to the LicenseInfo value used as the
        ' main registry licence.
        If _useRegistry Or tempUseRegistryForAlias Then
            tempPath = ":LM:SOFTWARE\Prilelia\Excel\" & Product & ":LicenseDup"
            result = pp_lfalias(_fHandle, _
                                tempPath, 15, 2, _password, 0)
            CheckError(result)
        ElseIf NoAlias = False Then
            result = pp_lfalias(_fHandle, _
                                aliasFilePath, 15, 1, _password, 0)
            CheckError(result)
        End If

        ' Slots 9 to 13 fill _UserNumber(0) to (4), and slot 13 is the session code. The read
        ' results are not checked.
        result = pp_getvarnum(_fHandle, 9, _UserNumber(0))
        result = pp_getvarnum(_fHandle, 10, _UserNumber(1))
        result = pp_getvarnum(_fHandle, 11, _UserNumber(2))
        result = pp_getvarnum(_fHandle, 12, _UserNumber(3))
        result = pp_getvarnum(_fHandle, 13, _UserNumber(4))
        ' CheckStatus reads through the handle opened above, so it must follow the open.
        CheckStatus()
        Return (IsLicensed())
    End Function

    ''' <summary>
    ''' Checks if a file exists
    ''' </summary>
    ''' <param name="fname">Path and filename to check for existence</param>
    ''' <returns>Boolean</returns>
    Private Function FileExists(ByRef fname As String) As Boolean
        On Error GoTo no_file
        If fname = "" Or fname.EndsWith("\") Then
            Return False
        End If
        Dim checker = Dir(fname, FileAttribute.Normal) 'Dir returns an empty string if the file does not exist
        If checker = "" Then
            GoTo no_file
        End If
        Return True

no_file:
        Return False
    End Function
    ''' <summary>
    ''' The path to the Level 9 Alias file
    ''' </summary>
    ''' <returns>String - Path of Environment Varible.SystemRoot + Product licence File Name</returns>
    ''' <remarks>This includes the filename</remarks>
    Private Function AliasPath() As String
        Return String.Concat(Environment.GetEnvironmentVariable("SystemRoot"), "\", Me.LicenceFileName)
    End Function


    ''' <summary>
    ''' Uses the method selected, or the default to set the computer number to be used
    ''' for licence checks and  level 9 passwords
    ''' </summary>
    ''' <remarks>Used for setting the activation or level 9 password</remarks>
    Friend Sub GetCompNo()

        ' Method D (65536) computes the number without the licence path; the other methods pass
        ' the path, so _fullLicencePath must be set first.
        If LicenseAlgorithm() = 65536 Then
            _computerNumber = pp_compno(65536, "", "")
        Else
            _computerNumber = pp_compno(LicenseAlgorithm, _fullLicencePath, "C")
        End If

    End Sub
    ''' <summary>
    ''' Set the text to the full licence file <see cref="LicencePath">path</see>
    ''' and <see cref="AlternatePath">alternate path</see>
    ''' and path to be used for checklicence <see cref="CheckLicense">CheckLicense</see> (
    ''' </summary>
    ''' <returns>Boolean - true is full path exists</returns>
    ''' <remarks>SetLicenseFileSettings() justs sets the three text entries of";
    ''' <list>
    ''' <item>LicenceFullPath - Used for checklicense</item>
    ''' <item>LicencePath</item>
    ''' <item>AlternatePath</item>
    ''' </list>
    ''' to new values. This command also calls the <see cref="GetLicenseLocationDetails">GetLicenseLocationDetails()</see>
    ''' method, which retrieves the location name using the registry
    ''' </remarks>
    Private Function SetLicenceFileSettings() As Boolean
        Dim tempPath As String = ""

        ' The method is read again from the registry on every call, so a value set through the
        ' LicenseMethod property does not survive a later CheckLicense.
        _licenseMethod = GetLicenceMethod

        ' With DontLoadSettings, _useAlternatePath and _useRegistry keep their current in-memory
        ' values.
        If Not DontLoadSettings Then
            GetLicenseLocationDetails()
        End If

        If _useRegistry Then
            _fullLicencePath = String.Concat(":LM:SOFTWARE\Prilelia\Excel\", Product, ":LicenseInfo")
        Else
            ' Both "C:\Lic" and "C:\Lic\" give "C:\Lic\MyAddin.lf" for the product "MyAddin".
            If _licencePath.EndsWith("\") Then
                tempPath = _licencePath
            Else
                tempPath = String.Concat(_licencePath, "\")
            End If
            _fullLicencePath = String.Concat(tempPath, Me.LicenceFileName)
        End If

        Return True
    End Function
    ''' <summary>
    ''' The function opens the file if it is not already open
    ''' reads the user codes and module information and 
    ''' keeps the information in memory ready for use by
    ''' various procedures.
    ''' It does not change the information.
    ''' </summary>
    ''' <remarks>This is the main method to be called to refresh the licence
    ''' information on the current object from the licence file.  It also 
    ''' Can be overridden to provide 3rd level protection or the appropriate 
    ''' security handshaking in or after this code.  Implementing applications should call 
    ''' this method ( to retrieve the latest information from the licence file.  
    ''' </remarks>
    Public Sub CheckStatus() Implements ILicenceApp.CheckStatus
        Dim type As String = "  "
        Dim tempServices As Boolean

        ' Start from the pessimistic state, so every early return leaves the licence unregistered
        ' and expired. _isDemoLicence is not reset here; only a D or P type or CheckComputerID
        ' changes it.
        _isExpired = True
        tempServices = False
        _isClockTurnedBack = False
        _terminalServicesRequired = False
        _isRegistered = False


        If _isBadFile Then
            _isExpired = True
            Return
        End If
        tempServices = IsTerminalServices()

        ' With an override ID, copy protection and the type and expiry checks are skipped. The
        ' licence counts as registered only if the ID is in the copy list, and ExpiryDate is not
        ' refreshed.
        If OverrideComputerID > 0 Then
            CheckComputerID()
            Return

        End If

        Dim result As Integer
        result = CopyCheck()
        ' The two-space text gives the library a buffer; only the first letter is tested below.
        pp_getvarchar(_fHandle, 9, type)

        ' "P" used for payments, "D" used for demomode
        If result = 1 Then
            If type.StartsWith("D") Then
                _isDemoLicence = True
                ' Demo licences are never checked for Terminal Services.
                CheckExpiryAndTurnBack(False)

            ElseIf type.StartsWith("P") Then
                _isDemoLicence = False
                CheckExpiryAndTurnBack(tempServices)

            Else
                _isExpired = False
            End If
            _isRegistered = True
        Else
            _isRegistered = False
        End If

    End Sub
    ''' <summary>
    ''' Calculates if the payment has expired and whether the clock has been 
    ''' turned back or is incorrectly set by the user
    ''' </summary>
    ''' <param name="bCheckTS">If the licence uses terminal services </param>
    ''' <remarks>This is now the main method applied to detect expriys and copy protection
    ''' It now allows clock stops and sets if they are brought back to the original
    ''' day of registration. Note it is now used for demos and licences too!
    ''' NB USE this code only</remarks>
    Private Sub CheckExpiryAndTurnBack(ByRef bCheckTS As Boolean)
        Dim result As Integer
        Dim myTexts(60) As Char
        Dim iMax As Integer
        Dim day2 As Integer
        Dim month2 As Integer
        Dim year2 As Integer
        Dim tempString As String = ""
        Const testType As String = "TS Licenced"

        pp_getvardate(_fHandle, 2, month2, day2, year2)

        If month2 = 0 Or day2 = 0 Or year2 = 0 Then
            _isRegistered = False
            _isExpired = True
        End If
        _expiryDate = DateSerial(year2, month2, day2)

        ' The 1 January 2000 date is treated as a date that was never set.
        If ExpiryDate = #1/1/2000# Then
            _isRegistered = False
            _isExpired = True
            Return
        End If

        ' An expired licence returns before the clock check, so IsClockTurnedBack stays False.
        result = pp_expired(_fHandle)
        CheckError(result)
        If result = 1 Then
            _isExpired = True
            Return
        End If

        ' The TS text is checked only when the clock check passes.
        If pp_valdate(_fHandle) = 0 Then
            _isClockTurnedBack = True
        ElseIf bCheckTS Then
            ' TS use needs the USR3 text to start exactly with "TS Licenced", as written by
            ' GrantTSLicence. Anything else, including the empty text written on cancel, sets
            ' TerminalServicesRequired, and that makes IsLicensed return False.
            result = pp_getvarchar(_fHandle, 13, myTexts)  ' 13 = LFX_USR3
            iMax = testType.Length
            If myTexts.Length >= iMax Then
                tempString = Left(myTexts, iMax)
            End If
            If tempString <> testType Then
                _terminalServicesRequired = True
            End If
        End If
        ' Reaching here means not expired even when the clock was turned back or TS is required;
        ' those flags block IsLicensed on their own.
        _isExpired = False
    End Sub
    ''' <summary>
    ''' Applies a method of checking if Terminal Server licence has been applied to 
    ''' application already
    ''' </summary>
    Private Sub CheckComputerID()
        Dim result As Integer
        Dim LngDecode As Integer
        Dim LNGNoCopies As Integer
        result = pp_getvarnum(_fHandle, 8, LNGNoCopies)
        CheckError(result)
        ' Copies are numbered from 1. Any match sets all flags; with no match the pessimistic
        ' values from CheckStatus stay.
        For i = 1 To LNGNoCopies
            result = pp_copyget(_fHandle, i, LngDecode)
            CheckError(result)
            If LngDecode = OverrideComputerID Then
                _isRegistered = True
                _isExpired = False
                _isClockTurnedBack = False
                _isBadFile = False
                _isDemoLicence = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads Prilelia' API Message library to get current error message 
    ''' for the type currently being created and stores it
    ''' </summary>
    ''' <param name="errornum">The specific API error number to convert to a string</param>
    ''' <returns>String representation of prilelia error number </returns>
    ''' <remarks>Will only work with Prilelia API implementations</remarks>
    Private Function LicenceErrorText(errornum As Integer) As String
        'put in correct error message explanation
        Dim message(80) As Char
        Dim Temp As Integer = errornum

        ' An 81-character buffer is passed for the library to fill; trailing spaces are trimmed
        ' from the result.
        Dim aMessage As String = New String(message)
        keylib32.pp_errorstr(Temp, aMessage)
        message = CType(aMessage, Char())
        Return New String(message).Trim
    End Function

    ''' <summary>
    ''' Creates an exception if a problem occurs with the API
    ''' </summary>
    ''' <returns>Returns the current error number (if none returns 0)</returns>
    ''' <param name="errornum">The error number to check - can be 0 for none</param>
    ''' <remarks>Codes 0, 1 and 22 are not treated as errors,
    ''' code 42 is a registry error and any other code throws an exception.
    ''' changed from void to return for when you have to delete/create files and chuck back an error inside your file handling block</remarks>
    Private Function CheckError(errornum As Integer) As Integer
        Dim message As String

        Select Case errornum
            ' These codes are returned to the caller, so for example ConvertToDemo can test for 1.
            Case 0, 1, 22
                'No problem
            Case 42
                message = "Error opening the licence registry:" & LicenceErrorText(errornum)
                Throw New Prilelia.API.Types.Licence.LicenceException(message)
            Case Else
                message = "Error occured #" & errornum & " -> " & LicenceErrorText(errornum) & ")"
                Throw New Prilelia.API.Types.Licence.LicenceException(message)
        End Select
        Return errornum
    End Function
    ''' <summary>
    ''' Evaluates the current <see cref="LicenseMethod">licence _method</see>
    ''' </summary>
    ''' <returns>A licensing algorithm code for the licence method</returns>
    Private Function LicenseAlgorithm() As Integer

        LicenseAlgorithm = 0


        ' An empty or unknown method gives algorithm 0.
        Select Case _licenseMethod
            Case "A"
                LicenseAlgorithm = 32
            Case "B"
                LicenseAlgorithm = 3
            Case "C"
                LicenseAlgorithm = 64
            Case "D"
                LicenseAlgorithm = 65536
        End Select

    End Function

    ''' <summary>
    ''' Retrieves the current method used as source of licensing information from the Registry
    ''' </summary>
    ''' <returns>Single letter A, B, C, or D</returns>
    ''' <remarks>Licence types are loaded at startup of applications and stored against the object
    ''' Both the type and configuration are thus set on here
    ''' Licence _method . "A" = Licence Folder, "B" = Alias(Office7 Only) "C" = Registry(95 Compatible) "D" cidalgo
    ''' Project licence as "Excel"</remarks>
    Public Function GetLicenceMethod() As String
        Dim RegKey As RegistryKey
        Dim tempString As String
        ' "A" is returned when the key or value is missing or empty, and also when any exception
        ' occurs, because the Catch swallows it.
        GetLicenceMethod = "A"
        Try

            RegKey = My.Computer.Registry.LocalMachine.OpenSubKey(RegPath, False)
            If RegKey Is Nothing = False Then
                tempString = RegKey.GetValue("Licence Method", "").ToString.Trim.ToUpper
                If tempString = "" Then
                    GetLicenceMethod = "A"
                Else
                    GetLicenceMethod = RegKey.GetValue("Licence Method", "").ToString.Trim.ToUpper
                End If
            End If
            RegKey.Close()

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Saves the current _licence method in the Registry
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks>Licence types are loaded at startup of applications and stored against the object
    ''' Both the type and configuration are thus set on here
    ''' Licence _method . "A" = Licence Folder, "B" = Alias(Office7 Only) "C" = Registry(95 Compatible)"D" cidalgo
    ''' Project licence as "Excel"</remarks>
    Public Sub SaveLicenceMethod(ByVal value As String)
        Dim RegKey As RegistryKey
        Dim tmpString As String
        tmpString = value.Trim.ToUpper
        ' Input is matched trimmed and case-insensitively, and stored upper-cased. For example, "
        ' b " is saved as "B".
        If tmpString = "A" OrElse tmpString = "B" OrElse tmpString = "C" OrElse tmpString = "D" Then
            value = value.Trim.ToUpper
        Else
            Throw New System.Exception("Not a valid key value.")
        End If
        RegKey = My.Computer.Registry.LocalMachine.OpenSubKey(RegPath, True)
        'Create licence key for system
        If RegKey Is Nothing = True Then
            My.Computer.Registry.LocalMachine.CreateSubKey(RegPath)
            RegKey = My.Computer.Registry.LocalMachine.OpenSubKey(RegPath, True)
        End If
        RegKey.SetValue("Licence Method", value)
        RegKey.Close()

    End Sub

    ''' <summary>
    ''' Retrieves the licensing method and LIcense Path details from the registry
    ''' </summary>
    Private Sub GetLicenseLocationDetails()
        Dim RegKey As RegistryKey
        Dim tempString As String = ""
        RegKey = My.Computer.Registry.LocalMachine.OpenSubKey(RegPath, False)

        If RegKey Is Nothing = False Then
            tempString = RegKey.GetValue("Use Alternate", "").ToString.Trim.ToUpper
            If tempString = "" Then
                _useAlternatePath = False
            Else
                ' The text converts implicitly to Boolean. "TRUE" and "FALSE", as saved through
                ' CStr, work, numeric text also converts, and other text throws
                ' InvalidCastException.
                _useAlternatePath = tempString
            End If

            tempString = RegKey.GetValue("Use Registry", "").ToString.Trim.ToUpper
            If tempString = "" Then
                _useRegistry = False
            Else
                _useRegistry = tempString
            End If
            RegKey.Close()
        End If

    End Sub

    ''' <summary>
    ''' Saves the Alternate License Path to the registry
    ''' </summary>
    Public Sub SaveLicenseLocationDetails()
        Dim RegKey As RegistryKey
        RegKey = My.Computer.Registry.LocalMachine.OpenSubKey(RegPath, True)
        'Create licence key for system
        If RegKey Is Nothing = True Then
            My.Computer.Registry.LocalMachine.CreateSubKey(RegPath)
            RegKey = My.Computer.Registry.LocalMachine.OpenSubKey(RegPath, True)
        End If
        ' CStr writes "True" or "False", which GetLicenseLocationDetails upper-cases on read.
        RegKey.SetValue("Use Alternate", CStr(_useAlternatePath))
        RegKey.SetValue("Alternate Path", _alternatePath)
        RegKey.SetValue("Use Registry", CStr(_useRegistry))
    End Sub
    ''' <summary>
    ''' True if the computer is running on a Terminal Server
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks>Uses the Prilelia "Pp_Sysinfo" method to establish
    ''' terminal services</remarks>
    Private Function IsTerminalServices() As Boolean
        ' Any nonzero result counts as a terminal server.
        Return (pp_sysinfo(1) <> 0)
    End Function

#End Region

#Region "Implementation specific - Apply trigger, allow user"

    ''' <summary>
    ''' Takes two letter triggers and decodes the second number to grant licence codes for days
    ''' </summary>
    ''' <param name="activationCode1">Lock string</param>
    ''' <param name="activationCode2">key string</param>
    Public Sub ApplyTrigger(ByRef activationCode1 As Integer, ByRef activationCode2 As Integer) Implements ILicenceApp.ApplyTrigger
        Dim LComputerID As Integer
        ' Zero means no override; a negative override reaches the overload and is rejected there
        ' as an invalid computer id.
        If _overrideComputerID = 0 Then
            LComputerID = _computerNumber
        Else
            LComputerID = _overrideComputerID
        End If

        ' SessionCode is evaluated here as an argument, so a missing code is generated and saved
        ' before decoding.
        ApplyTrigger(activationCode1, activationCode2, LComputerID, SessionCode)
    End Sub
    Public Sub ApplyTrigger(ByRef activationCode1 As Integer, ByRef activationCode2 As Integer, thisComputerID As Integer, thisSessionCode As Integer) Implements ILicenceApp.ApplyTrigger
        Dim daysCount As Integer
        Dim code As Integer
        'First step is to check that we havn't already applied this trigger
        pp_setvarnum(_fHandle, 13, 0)

        If Seed <= 0 Then
            Throw New Prilelia.API.Types.Licence.LicenceException("Invalid seed used")
        End If
        If thisComputerID <= 0 Then
            Throw New Prilelia.API.Types.Licence.LicenceException("Invalid computer id")
        End If
        If thisSessionCode = 0 Then
            Throw New Prilelia.API.Types.Licence.LicenceException("Invalid session code")
        End If

        code = pp_tcode(activationCode1, thisSessionCode, thisComputerID, Seed)
        ' daysCount is used only by codes 8, 9 and 14, by the message of code 5, and as a user
        ' count by codes 26 and 27.
        daysCount = pp_ndecrypt(activationCode2, Seed2)

        ' The session code is replaced after decoding and before the action runs. The pair just
        ' decoded was checked against the previous session code, and the next pair is checked
        ' against the new one.
        ResetSessionCode()
        Select Case code
            Case 49  'Nothing
            Case 1  'New Installation of a demo
                GrantLicence(365)
            Case 2  'License added
            Case 3 'deactivate
                ' This deletes the stored _computerNumber, not thisComputerID.
                CopyDelete(_computerNumber)
                RaiseEvent StatusChangeMessage("Application de-activation complete")
            Case 4 ' Demo Licence Default 14 days
                ConvertToDemo(14)
            Case 5 'extend payment - Allowed
                ' Code 5 always extends by 365 days from today, counted from today rather than
                ' from the old expiry date.
                ExtendPayment(365)
                If IsTerminalServices() Then
                    SetApplicationPath()
                End If
                RaiseEvent StatusChangeMessage("Activation complete (" & daysCount & ") days")
            Case 6 'stop payment (cancel licence)
                TurnOffPayments()
                If IsTerminalServices() Then
                    SetApplicationPath()
                End If
            Case 7
                'clock code
                CheckError(pp_upddate(_fHandle, 1))

                RaiseEvent StatusChangeMessage("Clock turned back reset")
            Case 8  'converttodemo
                ConvertToDemo(daysCount)
            Case 9 'GrantLicence(daysCount)
                GrantLicence(daysCount)
            Case 10 'TS licence start
                GrantTSLicence(False)
            Case 11 'TS licence cancel
                GrantTSLicence(True)
            Case 12 'Dmo Code
                ConvertToDemo(45)
            Case 13  'adduser
                Dim temp As Integer
                pp_getvarnum(_fHandle, 8, temp)
                If temp > 0 Then
                    ' The override ID is appended without erasing the existing entries, and only
                    ' when slot 8 holds a nonzero copy count.
                    CopyAdd(OverrideComputerID, False)
                Else
                    RaiseEvent StatusChangeMessage("Error adding code 13 - no current license")
                End If
            Case 14
                'Demo Code
                GrantLicence(daysCount)
            Case 15
                'adduser 1
                GrantUserNumber(1)
            Case 16
                'removeuser 1
                WithdrawUserNumber(1)
            Case 17
                'adduser 2
                GrantUserNumber(2)
            Case 18
                'removeuser 2
                WithdrawUserNumber(2)
            Case 19
                'adduser 3
                GrantUserNumber(3)
            Case 20
                'removeuser 3
                WithdrawUserNumber(3)
            Case 21
                'adduser 4
                GrantUserNumber(4)
            Case 22
                'removeuser 4
                WithdrawUserNumber(4)
            Case 23
                'adduser 5
                GrantUserNumber(5)
            Case 24
                'removeuser 5
                WithdrawUserNumber(5)
            Case 25
                'demo 1 year
                ConvertToDemo(365)
            Case 26 'Demo initial install for one computer, one user
                ' Here daysCount is written as the allowed-user count.
                AllowedUsersToApplication(daysCount)
                GrantLicence(365)
                GrantTSLicence(False)
            Case 27 'Single Computer, single user annual licence
                AllowedUsersToApplication(daysCount)
                GrantTSLicence(False)

            Case 31 'Single Computer, single user Exceler user
                GrantLicence(365)
                GrantUserNumber(3)

            ' Unknown codes throw only after slot 13 has been cleared and the session code
            ' replaced.
            Case Else
                Throw New Prilelia.API.Types.Licence.LicenceException("Invalid Code Entered")
        End Select
    End Sub

    ''' <summary>
    ''' The number of users currently set for the product
    ''' </summary>
    ''' <returns>The integer value of the users</returns>
    ''' <remarks>Product users limits used to limit the number of concurrent users</remarks>
    Public Function GetAllowedUsersCount() As Integer Implements ILicenceApp.GetAllowedUsersCount
        Dim result As Integer
        ' The function's own return value is passed by reference, so the library writes the user
        ' count straight into it.
        result = pp_getvarnum(_fHandle, 5, GetAllowedUsersCount)
        CheckError(result)
    End Function

    ''' <summary>
    ''' Sets the number of concurrent users of the product
    ''' </summary>
    ''' <param name="Users">Integer number to limit to</param>
    ''' <remarks>Product users limits used to limit the number of concurrent users
    ''' invalid interface for applications, internal use only</remarks>
    Private Sub AllowedUsersToApplication(ByRef Users As Integer)
        Dim result As Integer
        result = pp_setvarnum(_fHandle, 5, Users)
        CheckError(result)
    End Sub
    ''' <summary>
    ''' Deletes all copy protection and computer numbers of licence file
    ''' </summary>
    ''' <remarks>invalid interface for applications, internal use only</remarks>
    Private Sub CopyDelete(ByRef lCompNo As Integer)
        Dim result As Integer
        ' Method D deletes with -2 and ignores lCompNo; the other methods delete only the given
        ' number.
        If Me.LicenseAlgorithm = 65536 Then
            result = pp_copydelete(_fHandle, -2)
        Else
            result = pp_copydelete(_fHandle, lCompNo)
        End If

        CheckError(result)
    End Sub
    ''' <summary>
    ''' integer calculating whether current computer ID is stored as a copy protection value
    ''' </summary>
    ''' <remarks>invalid interface for applications, internal use only</remarks>
    Private Function CopyCheck() As Integer
        Dim errorId As Integer = 0
        If LicenseAlgorithm() = 65536 Then
            errorId = pp_copycheckth(_fHandle, 4, 0, 20)
        Else
            errorId = pp_copycheckth(_fHandle, 0, _computerNumber, 20)
        End If
        CheckError(errorId)
        Return errorId
    End Function

    ''' <summary>
    ''' Add a computerID to the copy protection list from the current computer
    ''' if bEraseall is True all previous copy protection values are removed and are set to this value
    ''' </summary>
    ''' <param name="lComputerID">Computer ID to add to copy protection</param>
    ''' <param name="bEraseall">Remove all other copy protects </param>
    Private Sub CopyAdd(ByRef lComputerID As Integer, Optional ByRef bEraseall As Boolean = True)
        Dim result, lMode, copyComputerID As Integer

        ' Mode 4 is used for method D. Otherwise mode 2 replaces all entries and mode 1 appends
        ' one.
        If LicenseAlgorithm() = 65536 Then
            lMode = 4
            copyComputerID = 0
        Else
            If bEraseall Then
                lMode = 2
            Else
                lMode = 1
            End If
            copyComputerID = lComputerID
        End If

        result = pp_copyadd(_fHandle, lMode, copyComputerID)
        CheckError(result)

    End Sub

    Private Sub GrantTSLicence(ByRef bCancel As Boolean)
        Dim result As Integer
        If bCancel = False Then
            ' This text must match the testType constant in CheckExpiryAndTurnBack exactly.
            result = pp_setvarchar(_fHandle, 13, "TS Licenced")
            SetApplicationPath()
            RaiseEvent StatusChangeMessage("Terminal Services/Citrix Licenced")
        Else
            result = pp_setvarchar(_fHandle, 13, "")
            RaiseEvent StatusChangeMessage("Terminal Services/Citrix UnLicenced")
        End If
        CheckError(result)
    End Sub
    ''' <summary>
    ''' Adds the current user, extends the payment date and sets the application path
    ''' </summary>
    ''' <param name="iNumDays">Number of days from now to extend</param>
    Private Sub GrantLicence(ByRef iNumDays As Integer)
        ' CopyAdd defaults to erase-all, so granting replaces every stored computer number with
        ' this one, except under method D, where mode 4 is used.
        CopyAdd(_computerNumber)
        ExtendPayment(iNumDays)
        If IsTerminalServices() Then
            SetApplicationPath()
        End If
        RaiseEvent StatusChangeMessage("Activation complete (" & iNumDays & ") days")
    End Sub

    ''' <summary>
    ''' converts the current licence date to a demo by making the date a 
    ''' given number of days from the current date and marking as a demo
    ''' </summary>
    ''' <param name="days">the number of days from now to make demo</param>
    Private Sub ConvertToDemo(ByVal days As Integer)
        Dim day As Integer
        Dim month As Integer
        Dim year As Integer
        Dim dummy As Integer

        ' The date starts from the library's current date plus days. For example, 14 gives a demo
        ' ending two weeks from today.
        pp_getdate(day, month, year, dummy)
        pp_adddays(day, month, year, days)

        pp_setvarchar(_fHandle, 9, "D")

        ' The message is raised only when the library returns 1; a 0 result passes silently.
        If CheckError(pp_setvardate(_fHandle, 2, day, month, year)) = 1 Then
            RaiseEvent StatusChangeMessage("Demo set to " & days & " days from today")
        End If
        ' A demo conversion also replaces the copy list with this computer.
        CopyAdd(_computerNumber)
    End Sub

    ''' <summary>
    ''' Extends the current licence by the number of days given
    ''' </summary>
    ''' <param name="days">The number in a day to add</param>
    ''' <remarks>Note that if the licence is expired, it adds on days from now and
    ''' not from the expired licence day.</remarks>
    Private Sub ExtendPayment(ByVal days As Integer)
        Dim result As Integer
        Dim day As Integer
        Dim month As Integer
        Dim year As Integer
        Dim dummy As Integer

        pp_getdate(day, month, year, dummy)
        pp_adddays(day, month, year, days)

        ' The type "P" is written before the date, then the stored date is refreshed; each step
        ' throws on a library error.
        CheckError(pp_setvarchar(_fHandle, 9, "P"))
        CheckError(pp_setvardate(_fHandle, 2, day, month, year))

        result = pp_upddate(_fHandle, 0)
        CheckError(result)

    End Sub

    ''' <summary>
    ''' Turns off payments by marking the licence type as "N"
    ''' </summary>
    Private Sub TurnOffPayments()
        CheckError(pp_setvarchar(_fHandle, 9, "N"))
        ' The result of the date update is not checked here.
        pp_upddate(_fHandle, 0)
    End Sub

    ''' <summary>
    ''' Flags a specific LS User number as used by the current computer
    ''' </summary>
    ''' <param name="iNum">Number between 1 and 5</param>
    ''' <remarks>Usernumber 1 - installed</remarks>
    Private Sub GrantUserNumber(ByRef iNum As Integer)
        ' User numbers 1 to 5 map to slots 9 to 13 and _UserNumber(0) to (4). For example, iNum 3
        ' uses slot 11 and index 2. iNum 5 shares slot 13 and index 4 with the session code. A
        ' value outside 1 to 5 throws IndexOutOfRangeException after the library write.
        pp_setvarnum(_fHandle, 9 + (iNum - 1), 1)

        _UserNumber(iNum - 1) = 1
    End Sub
    ''' <summary>
    ''' Removes a specific LS User number from the current computer
    ''' </summary>
    ''' <param name="iNum">Number between 1 and 5</param>
    ''' <remarks>UserNumber 0 - not installed</remarks>
    Private Sub WithdrawUserNumber(ByRef iNum As Integer)
        pp_setvarnum(_fHandle, 9 + (iNum - 1), 0)
        _UserNumber(iNum - 1) = 0
    End Sub
    ''' <summary>
    ''' Placeholder for setting the application path for Terminal Services users
    ''' </summary>
    ''' <remarks>This is called when activations are completed</remarks>
    Private Function SetApplicationPath() As Integer
        ' This always returns 0, and callers ignore the value.
        Return 0
    End Function
#End Region

End Class
