Option Explicit On

''' <summary>
''' A Friend module is visible only inside this assembly. Public on its members does not make them
''' visible outside it.
''' </summary>
Friend Module PPP_Definitions

    ''' <summary>
    ''' Each COMPNO_ value is its own power of two, so several methods can be combined with Or and
    ''' tested with And. 512 and 32768 are not used here.
    ''' </summary>
    Public Const COMPNO_BIOS = 1           '// DOS only
    Public Const COMPNO_HDSERIAL = 2       '// Windows 9x, NT (2k, CE), and DOS.
    Public Const COMPNO_HDLOCK = 4         '// DOS only
    Public Const COMPNO_HDTYPE = 8         '// DOS only
    Public Const COMPNO_NETNAME = 16       '// Windows 9x only (NT has own COMPNO).
    Public Const COMPNO_MACADDR = 32       '// Windows 9x (LAM Installations only), NT (2k, CE), and DOS.
    Public Const COMPNO_FILESTART = 64     '// DOS only
    Public Const COMPNO_WINPRODID = 128    '// Windows NT (2k, CE) only, and Win9x (NT admin mode supported).
    Public Const COMPNO_IPADDR = 256       '// Windows 9x, NT (2k, CE), and DOS.
    Public Const COMPNO_BIOS16 = 1024      '// 16-bit Windows only
    Public Const COMPNO_BIOS32 = 2048      '// 32-bit Windows 9x and Windows NT (2k, CE)
    Public Const COMPNO_MACADDR_WINNB = 4096   '// Windows NB only (WinNT 3.x).
    Public Const COMPNO_BIOS64 = 8192          '// 64-bit Windows NT (2k, CE).  64-bit OS only.
    Public Const COMPNO_MACADDR_4200 = 16384   '// 16-bit Windows 9x only (LAM Installations only).
    Public Const COMPNO_ENHANCED = 65536       '// 16-bit and 32-bit Windows 9x, and Windows NT (2k, CE)

    ''' <summary>
    ''' 32768 is the one bit skipped by the COMPNO_ flags, so it can be combined with them using Or
    ''' without clashing.
    ''' </summary>
    Public Const SUPPRESS_ERRORS = 32768   '// suppress licensing errors (display only)

    '-------------------------------------------------------------------------------------------------
    ' eSoft Definitions
    '-------------------------------------------------------------------------------------------------
    Public Const COPYDEL_ENHANCED = -2     '//;( Additional Enhanced Modes can be supplied by licensing server.
    '                                  '//;  It should be assumed that any negative value is invalid.  )

    Public Const ACTION_MANUAL = 0
    Public Const ACTION_AUTOADD = 1

    ' Copy Check Modes (used in WP_CopyCheck API function).
    Public Const COPYCHK_STRICT = 2
    ''' <summary>
    ''' STRICT and ENHANCED are separate bits (2 and 4).
    ''' </summary>
    Public Const COPYCHK_ENHANCED = 4

    ' Copy Add Modes (used in WP_CopyAdd API function).
    Public Const COPYADD_NORMAL = 0
    ''' <summary>
    ''' NORMAL is 0, so it adds no bit. Testing for it has to check that no other bit is set, not
    ''' use And.
    ''' </summary>
    Public Const COPYADD_ADDDUPE = 1
    Public Const COPYADD_ERASEALL = 2
    Public Const COPYADD_ENHANCED = 4

    '// Copy Get Modes (used in WP_CopyGet API function).
    Public Const COPYGET_ENHANCED = -1

    '// Licensing Location Type (eSoft)
    ' Used in WP_LocInitialize, indicating the location of the Licensing Flags.
    ' Used in WP_LocInit, indicating the location of the Enhanced Variables.
    Public Const LF_FILE = 1
    Public Const LF_REGISTRY = 2
    Public Const LF_CBOX_VERSA = 3         '//;( If you need this, please contact us. )
    Public Const LF_CBOX_560 = 4           '//;( If you need this, please contact us. )
    Public Const LF_INTERNET = 5

    '// Create Licensing Location (eSoft)
    ' Used in WP_LocInit, when attempting to create a Licensing Location.
    Public Const LF_CREATE_NORMAL = 0
    ''' <summary>
    ''' RDONLY, HIDDEN and SYSTEM have the same values as PP_RDONLY, PP_HIDDEN and PP_SYSTEM (1, 2,
    ''' 4).
    ''' </summary>
    Public Const LF_CREATE_RDONLY = 1
    Public Const LF_CREATE_HIDDEN = 2
    Public Const LF_CREATE_SYSTEM = 4
    Public Const LF_CREATE_MISSING = 8
    ''' <summary>
    ''' 16 and 32 follow the create bits 1 to 8, so open and create options can share one flag word
    ''' without overlapping.
    ''' </summary>
    Public Const LFOPEN_NOLOOP = 16
    Public Const LFOPEN_NOCACHE = 32       '// implied with WP_LAN_GetPath

    Public Const LFCREATE_OVERWRITE = 1   '// automatically overwrite files

    '// Licensing Alias File.
    Public Const LFALIAS_VERIFY_CHECKSUM = 1
    Public Const LFALIAS_FIND_RECENT = 2
    Public Const LFALIAS_OVERWRITE_OLDER = 4
    Public Const LFALIAS_CREATE_MISSING = 8
    ''' <summary>
    ''' With no type suffix, &amp;H80000000 is an Integer literal equal to -2147483648, so any flag
    ''' word holding this bit becomes negative; test for it with And rather than by sign or size.
    ''' </summary>
    Public Const LFALIAS_SCATTER = &H80000000

    '// EZ Trial Version 1 Dialog Flags.
    Public Const EZTRIG1DLG_PROCESS = 1
    Public Const EZTRIG1DLG_DELAYED = 2

    '// EZ Trial Version 1 Result Codes.
    Public Const EZTRIAL1_ERROR = 0
    Public Const EZTRIAL1_RETAIL = 1
    Public Const EZTRIAL1_DEMO = 2
    Public Const EZTRIAL1_BINDING_FAILED = 3
    Public Const EZTRIAL1_EXPIRED = 4
    Public Const EZTRIAL1_CLOCKTURNEDBACK = 5
    Public Const EZTRIAL1_PERIODIC = 6
    Public Const EZTRIAL1_EXCEEDED_USERS = 7

    '// Semaphore definitions (internal only)
    Public Const SEM_FILE = 0

    '// WP_Lock Processor Settings
    Public Const PP_TERMSERV = 1
    Public Const PP_VMWARE = 2
    Public Const PP_VIRTUALPC = 4
    Public Const PP_64BIT = 8

    '// Update flags
    Public Const UPDDATE_FORCE = 1
    Public Const UPDDATE_NOTIME = 2

    '// Transfer eSoft Modes (used in WP_CopyGet and WP_CopyAdd)
    '// WP_CopyGet.
    Public Const PP_TRANSFER_ENHANCED = -1


    '-------------------------------------------------------------------------------------------------
    ' Error Codes And Status Codes
    '-------------------------------------------------------------------------------------------------
    '// Internal Result Codes.
    Public Const PP_FAILURE = 0
    ''' <summary>
    ''' PP_FALSE equals PP_FAILURE and PP_TRUE equals PP_SUCCESS, so each pair is interchangeable in
    ''' comparisons.
    ''' </summary>
    Public Const PP_FALSE = 0
    Public Const PP_SUCCESS = 1
    Public Const PP_TRUE = 1

    '// Public Result Codes.
    '// File Create, Modify, Delete errors
    Public Const ERR_INVALID_ATTRIBUTES = 2
    Public Const ERR_CANNOT_CHANGE_ATTRIBS = 3
    Public Const ERR_HFILE_ERROR = 4
    Public Const ERR_CANNOT_WRITE_FILE = 5
    Public Const ERR_CANNOT_CLOSE_FILE = 6
    Public Const ERR_CANNOT_OPEN_FILE = 7
    Public Const ERR_CANNOT_READ_FILE = 8
    Public Const ERR_CANNOT_CREATE_FILE = 9
    Public Const ERR_CANNOT_DELETE_FILE = 10
    Public Const ERR_FILE_WAS_CREATED = 11

    '// Password and Activation Errors
    Public Const ERR_INVALID_PASSWORD = 12
    Public Const ERR_WRONG_PASSWORD = 13
    Public Const ERR_INCORRECT_PARAMETERS = 14
    Public Const ERR_FILE_MISSING = 15

    '// Memory errors, allocation errors, general errors
    Public Const ERR_MEMORY_ALLOCATION = 16
    Public Const ERR_MEMORY_FREE = 17
    Public Const ERR_MEMORY_LOCK = 18

    '// Slot Errors
    Public Const ERR_SLOT_NUM_INVALID = 19
    Public Const ERR_SLOT_EMPTY = 20
    Public Const ERR_SLOTS_FULL = 21
    Public Const ERR_SLOT_ALREADY_ASSIGNED = 22
    Public Const ERR_NET_LIC_FULL = 23

    '// Variables
    Public Const ERR_COMPNO_NOT_FOUND = 24
    Public Const ERR_VAR_NO_INVALID = 25
    Public Const ERR_SOFT_EXPIRATION = 26
    Public Const ERR_EXPTYPE_INVALID = 27
    Public Const ERR_EXP_DATE_EMPTY = 28
    Public Const ERR_STRING_TOO_LONG = 29

    '// Licensing errors
    Public Const ERR_CURRENT_DATE_OLDER = 30
    Public Const ERR_CANNOT_LOCK_FILE = 31
    Public Const ERR_WRONG_LF_VERSION = 32
    Public Const ERR_CORRUPT_LICENSE_FILE = 33
    Public Const ERR_SEM_FILE_LOCKED = 34
    Public Const ERR_CORRUPT_CONTROL_FILE = 35
    Public Const ERR_WRONG_CF_SERIAL_NUM = 36

    '// New Licensing Errors.
    Public Const ERR_LF_LOCKED = 37
    Public Const ERR_LF_CHECKSUM_INVALID = 38

    '// Additional errors.
    Public Const ERR_NOT_APPLICABLE = 39
    Public Const ERR_NOT_IMPLEMENTED_YET = 40
    Public Const ERR_FILE_EXISTS = 41
    Public Const ERR_REGISTRY_OPEN = 42
    Public Const ERR_REGISTRY_QUERY = 43
    Public Const ERR_REGISTRY_CLOSE = 44
    Public Const ERR_REGISTRY_READ = 45
    Public Const ERR_REGISTRY_SET = 46

    '// ChipBox Errors.
    Public Const ERR_CBOX_NOT_PRESENT = 47
    Public Const ERR_CBOX_WRONG_TYPE = 48
    Public Const ERR_CBOX_READ_RAM1_ERROR = 49
    Public Const ERR_CBOX_READ_RAM2_ERROR = 50
    Public Const ERR_CBOX_WRITE_RAM1_ERROR = 51
    Public Const ERR_CBOX_WRITE_RAM2_ERROR = 52
    Public Const ERR_CBOX_ID1_ERROR = 53
    Public Const ERR_CBOX_ID2_ERROR = 54
    Public Const ERR_CBOX_ID3_ERROR = 55

    Public Const ERR_VAR_NOT_AVAILABLE = 56

    '// Internet Result Codes.
    Public Const ERR_DEMO_HAS_EXPIRED = 57

    '// Winsock Result Codes.
    Public Const ERR_WINSOCK_STARTUP_ERROR = 58
    Public Const ERR_WINSOCK_CANNOT_RESOLVE_HOST = 59
    Public Const ERR_WINSOCK_CANNOT_CREATE_SOCKET = 60
    Public Const ERR_WINSOCK_CANNOT_CONNECT_TO_SERVER = 61
    Public Const ERR_WINSOCK_CANNOT_SEND_DATA = 62
    Public Const ERR_WINSOCK_CANNOT_READ_DATA = 63
    Public Const ERR_NO_MORE_SOFTWARE_KEYS_AVAILABLE = 64
    Public Const ERR_INVALID_SERVER_RESPONSE = 65
    Public Const ERR_CANNOT_ALLOCATE_MEMORY = 66
    Public Const ERR_WINSOCK_CANNOT_RESOLVE_PROXY = 67
    Public Const ERR_ALIAS_FILE_DOES_NOT_MATCH = 68
    Public Const ERR_INVALID_CODE_ENTERED = 69
    Public Const ERR_INVALID_REGKEY2_ENTERED = 70

    '// New Licensing/Network Errors.
    Public Const ERR_ACCESS_DENIED = 71
    Public Const ERR_NON_WIN32_OS = 72
    Public Const ERR_DRIVER_CORRUPT = 73
    Public Const ERR_MARKED_FOR_DELETE = 74
    Public Const ERR_INVALID_NETHANDLE = 75
    Public Const ERR_NO_MESSAGES = 76
    Public Const ERR_ALREADY_OPEN = 77
    Public Const ERR_INVALID_NETWORK_ADDRESS = 78
    Public Const ERR_NON_WIN64_OS = 79
    Public Const ERR_NOT_SUPPORTED_BY_OS = 80
    Public Const ERR_COULD_NOT_LOAD_DLL = 81
    Public Const ERR_FUNCTION_NOT_AVAILABLE = 82
    Public Const ERR_NO_DRIVES_FOUND = 83
    Public Const ERR_INTERNAL_BROADCAST = 84
    Public Const ERR_BIND_FAILED = 85
    Public Const ERR_CANNOT_CREATE_THREAD = 86
    Public Const ERR_NETWORK_CONNECTIVITY = 87
    Public Const ERR_COULD_NOT_INSTALL_DRIVER = 88
    Public Const ERR_NETWORK_RECONNECTED = 89

    Public Const ERR_NET_MULTI_STARTUP = 90

    '// BIOS32 Errors.
    Public Const ERR_ACCESS_DENIED_BIOS32 = -ERR_ACCESS_DENIED
    ''' <summary>
    ''' Each BIOS32 code is the negation of the matching general code, so -71 is
    ''' ERR_ACCESS_DENIED_BIOS32 and 71 is ERR_ACCESS_DENIED. Renumbering a general code also moves
    ''' its BIOS32 twin.
    ''' </summary>
    Public Const ERR_NON_WIN32_OS_BIOS32 = -ERR_NON_WIN32_OS
    Public Const ERR_DRIVER_CORRUPT_BIOS32 = -ERR_DRIVER_CORRUPT
    Public Const ERR_MARKED_FOR_DELETE_BIOS32 = -ERR_MARKED_FOR_DELETE


    '// File Attributes.
    Public Const PP_NORMAL = 0
    Public Const PP_RDONLY = 1
    Public Const PP_HIDDEN = 2
    Public Const PP_SYSTEM = 4


    '-------------------------------------------------------------------------------------------------
    ' Expire Types
    '-------------------------------------------------------------------------------------------------
    Public Const EXP_NONE = "N"
    Public Const EXP_EXE_LIMIT = "E"
    Public Const EXP_SHAREWARE_VER = "S"
    Public Const EXP_PAYMENT_LIMIT = "P"
    Public Const EXP_DEMO_VERSION = "D"

    '-------------------------------------------------------------------------------------------------
    ' Variable numbers used for Get and Put operations in the PPP A.P.I.
    '-------------------------------------------------------------------------------------------------
    Public Const VAR_COMPANY = 1           '// . Company Name.
    Public Const VAR_NAME = 2              '// ^ Licensee Name.
    Public Const VAR_ADDRESS1 = 3          '// ^ Licensee Address 1.
    Public Const VAR_ADDRESS2 = 4          '// ^ Licensee Address 2.
    Public Const VAR_ADDRESS3 = 5          '// ^ Licensee Address 3.
    Public Const VAR_PHONE1 = 6            '// . Phone number 1.
    Public Const VAR_PHONE2 = 7            '// . Phone number 2.
    Public Const VAR_SERIAL_TEXT = 8       '// ^ Serial number in Text format.
    Public Const VAR_EXPIRE_TYPE = 9       '// . Expiration Type.

    Public Const VAR_UDEF_CHAR_1 = 10      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_2 = 11      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_3 = 12      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_4 = 13      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_5 = 14      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_6 = 15      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_7 = 16      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_8 = 17      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_9 = 18      '// . User definable character string.
    Public Const VAR_UDEF_CHAR_10 = 19     '// . User definable character string.

    Public Const VAR_EZTRIAL_COMPNO_DRIVE = 20     '// . CompNo Drive.
    Public Const VAR_EZTRIAL_SYSDIR_FILENAME = 21  '// . System Directory file name.

    Public Const VAR_EZTRIG_COMPNO_DRIVE = 22      '// . CompNo Drive.
    Public Const VAR_EZTRIAL_REG_ALIAS1 = 23       '// . Registry Alias in String format.
    Public Const VAR_EZTRIAL_REG_ALIAS2 = 24       '// . Registry Alias 2 in String format.
    Public Const VAR_EZTRIG_DLG_LABELS = 25        '// . EZ Trial Dialog Strings.
    Public Const VAR_AUTOCL_PROXY_ADDR = 26        '// . Proxy Server used for Internet Updates.

    '// ^ Internet Variables.
    Public Const VAR_AUTOCL_URL_VISIT = 27     '// . URL for visit homepage (PPPBTNS.CLS).
    Public Const VAR_AUTOCL_URL_BUYNOW = 28    '// . URL for buy now (PPPBTNS.CLS).
    Public Const VAR_AUTOCL_URL_UNLOCK = 29    '// . URL for unlock demo (PPPBTNS.CLS).
    Public Const VAR_AUTOCL_URL_REGISTER = 30  '// . URL for registration (PPPAUTOC.CLS).

    Public Const VAR_EZTRIAL_COMPNO_FILE = 31      '// . Short file name for pre-determined CompNo
    Public Const VAR_EZTRIG_COMPNO_FILE = 32       '// . Short file name for pre-determined CompNo
    Public Const VAR_LICENSEPW = 33


    ''' <summary>
    ''' Number fields start again at 1, so the same number names a different field here than in the
    ''' text set (1 is VAR_COMPANY as text). Which field is meant depends on whether a text, number
    ''' or date Get or Put is used.
    ''' </summary>
    Public Const VAR_SERIAL_NUM = 1
    Public Const VAR_EXP_COUNT = 2
    Public Const VAR_EXP_LIMIT = 3
    Public Const VAR_LAN_COUNT = 4
    Public Const VAR_LAN_LIMIT = 5
    Public Const VAR_INSTALL_COUNT = 6
    Public Const VAR_INSTALL_LIMIT = 7
    Public Const VAR_AUTHORIZED_COMPS = 8

    Public Const VAR_UDEF_NUM_1 = 9
    Public Const VAR_UDEF_NUM_2 = 10
    Public Const VAR_UDEF_NUM_3 = 11
    Public Const VAR_UDEF_NUM_4 = 12
    Public Const VAR_UDEF_NUM_5 = 13
    Public Const VAR_LF_CHECKSUM = 14

    '// EZ Trial V1.  Type NUMBER.
    Public Const VAR_EZTRIAL_SOFT_BINDING = 15
    Public Const VAR_EZTRIAL_HARD_BINDING = 16
    Public Const VAR_EZTRIAL_COMPNO_THRESHOLD = 17
    Public Const VAR_EZTRIAL_CONVERT_COPIES = 18
    Public Const VAR_EZTRIAL_UPDATE_LAST_TIME = 19
    Public Const VAR_EZTRIAL_COMPNO_ALGORITHMS = 20
    Public Const VAR_EZTRIAL_FILE_VERSION = 21
    Public Const VAR_EZTRIG_FLAGS = 22
    Public Const VAR_EZTRIG_COMPNO_ALGORITHMS = 23
    Public Const VAR_EZTRIG_SEED = 24

    Public Const VAR_EZTRIG_REGKEY2SEED = 25

    Public Const VAR_EZTRIAL_DAYS_TO_RUN = 26      '// EZ Trial V1 only.  Obsolete.
    Public Const VAR_EZTRIAL_TIMES_TO_RUN = 27     '// EZ Trial V1 only.  Obsolete.

    Public Const VAR_LICENSEID = 28
    Public Const VAR_CUSTOMERID = 29


    ' Expiration Dates
    Public Const VAR_EXP_DATE_SOFT = 1
    Public Const VAR_EXP_DATE_HARD = 2
    Public Const VAR_LAST_DATE = 3
    Public Const VAR_LAST_TIME = 4
    Public Const VAR_UDEF_DATE_1 = 5
    Public Const VAR_UDEF_DATE_2 = 6
    Public Const VAR_UDEF_DATE_3 = 7
    Public Const VAR_UDEF_DATE_4 = 8
    Public Const VAR_UDEF_DATE_5 = 9

    Public Const VAR_PRODUCT = 11
    Public Const VAR_DISTRIBUTOR = 12

    Public Const VAR_USER_DEF_1 = 10
    Public Const VAR_USER_DEF_2 = 9
    Public Const VAR_USER_DEF_3 = 10
    Public Const VAR_USER_DEF_4 = 5

    ''' <summary>
    ''' Same value as the Win32 SW_SHOWNORMAL show command.
    ''' </summary>
    Public Const SW_SHOWNORMAL = 1

End Module

''' <summary>
''' Binary is 0, so a SerializedFormat variable that has never been set holds Binary.
''' </summary>
Public Enum SerializedFormat
    Binary = 0
    Document = 1
End Enum
