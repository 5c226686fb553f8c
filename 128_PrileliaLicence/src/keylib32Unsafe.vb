' Declares the native entry points of Keylib32.dll so managed code can call them as Shared methods
' of one internal class. Each Declare binds a Visual Basic signature to the exported function of
' the same name. String arguments are converted to ANSI text, and Integer arguments cross as
' 32-bit values. The class holds no state of its own. Results come back as the Integer return
' value, or through ByRef parameters that the DLL writes into the caller's variables. Binding is
' by position only, so callers must pass arguments in exactly the declared order.
Imports System.Security

''' <summary>
''' Under code access security, this attribute stops the runtime from walking the call stack to
''' check unmanaged-code permission on every call into the DLL. Any such check is left to whoever
''' calls these members.
''' </summary>
<SuppressUnmanagedCodeSecurity()>
Friend NotInheritable Class keylib32Unsafe

    ''' <summary>
    ''' The three date parts are passed by reference, so the DLL can both read them and overwrite
    ''' the caller's variables. Only the day count is passed by value. As a Sub it reports no
    ''' status, so a bad date cannot be signalled through a return code.
    ''' </summary>
    Public Declare Ansi Sub pp_adddays Lib "Keylib32.dll" (ByRef month As Integer, ByRef day As Integer, ByRef year As Integer, ByVal days As Integer)

    ''' <summary>
    ''' The bit field is ByRef here and in pp_bitset, so those two calls can change the caller's
    ''' variable. pp_bittest below takes it ByVal and so can only read a copy.
    ''' </summary>
    Public Declare Ansi Function pp_bitclear Lib "Keylib32.dll" (ByRef bit_field As Integer, ByVal bit_number As Integer) As Integer

    Public Declare Ansi Function pp_bitset Lib "Keylib32.dll" (ByRef bit_field As Integer, ByVal bit_number As Integer) As Integer

    Public Declare Ansi Function pp_bittest Lib "Keylib32.dll" (ByVal bit_field As Integer, ByVal bit_number As Integer) As Integer

    Public Declare Ansi Function pp_cenum Lib "Keylib32.dll" () As Integer

    ''' <summary>
    ''' The checksum comes back through the ByRef argument. The Integer return value is a separate
    ''' result, so callers need to look at both.
    ''' </summary>
    Public Declare Ansi Function pp_checksum Lib "Keylib32.dll" (ByVal filename As String, ByRef checksum As Integer) As Integer

    Public Declare Ansi Function pp_chkvarchar Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer) As Integer

    Public Declare Ansi Function pp_chkvardate Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer) As Integer

    Public Declare Ansi Function pp_chkvarnum Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer) As Integer

    ''' <summary>
    ''' Both strings are sent as ANSI. Characters outside the system code page are replaced during
    ''' conversion before the DLL sees them.
    ''' </summary>
    Public Declare Ansi Function pp_compno Lib "Keylib32.dll" (ByVal cnotype As Integer, ByVal filename As String, ByVal hard_drive As String) As Integer

    Public Declare Ansi Function pp_compno32drivers Lib "Keylib32.dll" (ByVal driver As Integer, ByVal flags As Integer) As Integer

    Public Declare Ansi Function pp_convertv3 Lib "Keylib32.dll" (ByVal handle As Integer, ByVal v3_cf As String, ByVal v3_cpf As String, ByVal v3_sn As Integer) As Integer

    Public Declare Ansi Function pp_copyadd Lib "Keylib32.dll" (ByVal handle As Integer, ByVal flags As Integer, ByVal comp_num As Integer) As Integer

    Public Declare Ansi Function pp_copycheck Lib "Keylib32.dll" (ByVal handle As Integer, ByVal action As Integer, ByVal comp_num As Integer) As Integer

    Public Declare Ansi Function pp_copycheckth Lib "Keylib32.dll" (ByVal handle As Integer, ByVal action As Integer, ByVal comp_num As Integer, ByVal threshold As Integer) As Integer

    Public Declare Ansi Function pp_copydelete Lib "Keylib32.dll" (ByVal handle As Integer, ByVal comp_num As Integer) As Integer

    ''' <summary>
    ''' The slot is an input taken by value, and the matching number is written back through
    ''' comp_num. Callers should read comp_num only after examining the return value.
    ''' </summary>
    Public Declare Ansi Function pp_copyget Lib "Keylib32.dll" (ByVal handle As Integer, ByVal slot As Integer, ByRef comp_num As Integer) As Integer

    Public Declare Ansi Function pp_countdec Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer) As Integer

    Public Declare Ansi Function pp_countinc Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer) As Integer

    Public Declare Ansi Function pp_daysleft Lib "Keylib32.dll" (ByVal handle As Integer, ByRef daysleft As Integer) As Integer

    ''' <summary>
    ''' pp_decrypt, pp_encrypt and pp_errorstr are Subs with no return value. Each passes all of its
    ''' strings ByVal as ANSI text.
    ''' </summary>
    Public Declare Ansi Sub pp_decrypt Lib "Keylib32.dll" (ByVal iinstr As String, ByVal pwstr As String, ByVal ret As String)

    Public Declare Ansi Sub pp_encrypt Lib "Keylib32.dll" (ByVal iinstr As String, ByVal pwstr As String, ByVal ret As String)

    Public Declare Ansi Sub pp_errorstr Lib "Keylib32.dll" (ByVal number As Integer, ByVal buffer As String)

    Public Declare Ansi Function pp_expired Lib "Keylib32.dll" (ByVal handle As Integer) As Integer

    ''' <summary>
    ''' This signature has thirteen positional parameters mixing Integers and Strings. Swapping two
    ''' Strings, or two Integers, still compiles, so any change here or at a call site must keep the
    ''' exact order.
    ''' </summary>
    Public Declare Ansi Function pp_exportactfile Lib "Keylib32.dll" (ByVal flags As Integer, ByVal lfhandle As Integer, ByVal regsavepath As String, ByVal filepath As String, ByVal server As String, ByVal url As String, ByVal Key As String, ByVal licenseid As Integer, ByVal password As String, ByVal compid As Integer, ByVal version As String, ByVal productid As Integer, ByVal source As String) As Integer

    ''' <summary>
    ''' The error code and the handle are both ByRef outputs, alongside the Integer return value.
    ''' The caller supplies two variables to receive them.
    ''' </summary>
    Public Declare Ansi Function pp_eztrial1 Lib "Keylib32.dll" (ByVal filename As String, ByVal password As String, ByRef errorcode As Integer, ByRef lfhandle As Integer) As Integer

    Public Declare Ansi Function pp_eztrial1test Lib "Keylib32.dll" (ByVal lfhandle As Integer, ByRef errorcode As Integer) As Integer

    Public Declare Ansi Function pp_eztrial2 Lib "Keylib32.dll" (ByVal hwnd As Integer, ByVal filename As String, ByVal password As String, ByVal flags As Integer, ByRef errorcode As Integer, ByRef lfhandle As Integer) As Integer

    ''' <summary>
    ''' The window handle is declared as a 32-bit Integer. It therefore carries only 32 bits of
    ''' whatever handle value the caller passes.
    ''' </summary>
    Public Declare Ansi Function pp_eztrig1 Lib "Keylib32.dll" (ByVal hwnd As Integer, ByVal filename As String, ByVal password As String, ByRef errorcode As Integer) As Integer

    ''' <summary>
    ''' flags is ByVal in this dialog variant but ByRef in pp_eztrig1ex below, where the DLL can
    ''' write flags back. tcvalue and tcdata are ByRef outputs in both.
    ''' </summary>
    Public Declare Ansi Function pp_eztrig1dlg Lib "Keylib32.dll" (ByVal hwnd As Integer, ByVal handle As Integer, ByVal flags As Integer, ByVal dlg_labels As String, ByVal usercode1 As Integer, ByVal usercode2 As Integer, ByVal tcseed As Integer, ByVal regkey2seed As Integer, ByRef tcvalue As Integer, ByRef tcdata As Integer) As Integer

    Public Declare Ansi Function pp_eztrig1ex Lib "Keylib32.dll" (ByVal handle As Integer, ByVal regkey1 As Integer, ByVal regkey2 As Integer, ByRef flags As Integer, ByVal usercode1 As Integer, ByVal usercode2 As Integer, ByVal tcseed As Integer, ByVal regkey2seed As Integer, ByRef tcvalue As Integer, ByRef tcdata As Integer) As Integer

    Public Declare Ansi Function pp_filedelete Lib "Keylib32.dll" (ByVal filename As String) As Integer

    Public Declare Ansi Function pp_getcode Lib "Keylib32.dll" (ByVal hwnd As Integer, ByVal str_title As String, ByVal str_cenum As String, ByVal str_comp As String, ByVal str_code As String) As Integer

    ''' <summary>
    ''' All four parts are ByRef outputs, so the caller must provide variables rather than literals.
    ''' The same holds for pp_gettime.
    ''' </summary>
    Public Declare Ansi Sub pp_getdate Lib "Keylib32.dll" (ByRef month As Integer, ByRef day As Integer, ByRef year As Integer, ByRef dayofweek As Integer)

    Public Declare Ansi Sub pp_gettime Lib "Keylib32.dll" (ByRef hours As Integer, ByRef minutes As Integer, ByRef seconds As Integer, ByRef hseconds As Integer)

    Public Declare Ansi Function pp_getvarchar Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByVal buffer As String) As Integer

    ''' <summary>
    ''' Reading a date variable returns its three parts through ByRef arguments. The matching
    ''' pp_setvardate takes the same three parts ByVal in the same order.
    ''' </summary>
    Public Declare Ansi Function pp_getvardate Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByRef month_hours As Integer, ByRef day_minutes As Integer, ByRef year_seconds As Integer) As Integer

    ''' <summary>
    ''' The value is written back by reference. pp_setvarnum takes it by value in the same argument
    ''' position.
    ''' </summary>
    Public Declare Ansi Function pp_getvarnum Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByRef Value As Integer) As Integer

    Public Declare Ansi Function pp_gotourl Lib "Keylib32.dll" (ByVal hwnd As Integer, ByVal lfhandle As Integer, ByVal flags As Integer, ByVal url As String) As Integer

    Public Declare Ansi Function pp_hdserial Lib "Keylib32.dll" (ByVal drive As String) As Integer

    Public Declare Ansi Function pp_importactfile Lib "Keylib32.dll" (ByVal flags As Integer, ByVal lfhandle As Integer, ByVal filetype As Integer, ByVal compid As Integer, ByRef regkey1 As Integer, ByRef regkey2 As Integer, ByRef session As Integer, ByVal licensupd As String) As Integer

    Public Declare Ansi Function pp_lanactive Lib "Keylib32.dll" (ByVal handle As Integer) As Integer

    Public Declare Ansi Function pp_lancheck Lib "Keylib32.dll" (ByVal handle As Integer) As Integer

    ''' <summary>
    ''' Month and year are inputs by value, and only day is ByRef. So day is the one argument the
    ''' DLL can change.
    ''' </summary>
    Public Declare Ansi Sub pp_lastday Lib "Keylib32.dll" (ByVal month As Integer, ByRef day As Integer, ByVal year As Integer)

    Public Declare Ansi Function pp_lfalias Lib "Keylib32.dll" (ByVal handle As Integer, ByVal filename As String, ByVal lfflags As Integer, ByVal lftype As Integer, ByVal password As String, ByRef recenthandle As Integer) As Integer

    Public Declare Ansi Function pp_lfclose Lib "Keylib32.dll" (ByVal handle As Integer) As Integer

    Public Declare Ansi Function pp_lfcopy Lib "Keylib32.dll" (ByVal handle As Integer, ByVal filename As String, ByVal lftype As Integer) As Integer

    ''' <summary>
    ''' Unlike pp_lfopen, this declaration has no ByRef handle argument. Its only result is the
    ''' Integer return value.
    ''' </summary>
    Public Declare Ansi Function pp_lfcreate Lib "Keylib32.dll" (ByVal file As String, ByVal flags As Integer, ByVal lftype As Integer, ByVal password As String, ByVal attrib As Integer) As Integer

    Public Declare Ansi Function pp_lfdelete Lib "Keylib32.dll" (ByVal file As String, ByVal flags As Integer, ByVal lftype As Integer, ByVal password As String) As Integer

    Public Declare Ansi Function pp_lflock Lib "Keylib32.dll" (ByVal mem_handle As Integer) As Integer

    ''' <summary>
    ''' The handle is a ByRef output written by the DLL. The Integer return value is a separate
    ''' result from that handle.
    ''' </summary>
    Public Declare Ansi Function pp_lfopen Lib "Keylib32.dll" (ByVal filename As String, ByVal lfflags As Integer, ByVal lftype As Integer, ByVal password As String, ByRef handle As Integer) As Integer

    Public Declare Ansi Function pp_lfunlock Lib "Keylib32.dll" (ByVal mem_handle As Integer) As Integer

    Public Declare Ansi Function pp_libtest Lib "Keylib32.dll" (ByVal testnum As Integer) As Integer

    ''' <summary>
    ''' All four version parts come back by reference. A caller declares four Integer variables and
    ''' reads them after the call.
    ''' </summary>
    Public Declare Ansi Sub pp_libversion Lib "Keylib32.dll" (ByRef ver1 As Integer, ByRef ver2 As Integer, ByRef ver3 As Integer, ByRef ver4 As Integer)

    ''' <summary>
    ''' pp_ndecrypt and pp_nencrypt share one shape: an Integer and a seed in, and an Integer out.
    ''' </summary>
    Public Declare Ansi Function pp_ndecrypt Lib "Keylib32.dll" (ByVal number As Integer, ByVal Seed As Integer) As Integer

    ''' <summary>
    ''' In this variant the four numbers are ByRef outputs and the call returns an Integer. In
    ''' pp_nencryptx below they are ByVal inputs and the call is a Sub.
    ''' </summary>
    Public Declare Ansi Function pp_ndecryptx Lib "Keylib32.dll" (ByVal buffer As String, ByRef number1 As Integer, ByRef number2 As Integer, ByRef number3 As Integer, ByRef number4 As Integer, ByVal Seed As Integer) As Integer

    Public Declare Ansi Function pp_nencrypt Lib "Keylib32.dll" (ByVal number As Integer, ByVal Seed As Integer) As Integer

    Public Declare Ansi Sub pp_nencryptx Lib "Keylib32.dll" (ByVal buffer As String, ByVal number1 As Integer, ByVal number2 As Integer, ByVal number3 As Integer, ByVal number4 As Integer, ByVal Seed As Integer)

    Public Declare Ansi Function pp_netclose Lib "Keylib32.dll" (ByVal lNetHandle As Integer) As Integer

    ''' <summary>
    ''' The net handle and the error code are both written back by reference. The two Strings and
    ''' three Integers before them are inputs only.
    ''' </summary>
    Public Declare Ansi Function pp_netopen Lib "Keylib32.dll" (ByVal NetPassword As String, ByVal flags As Integer, ByVal time_out As Integer, ByVal unused_string As String, ByRef lNetHandle As Integer, ByRef lErrorCode As Integer) As Integer

    Public Declare Ansi Function pp_nettest Lib "Keylib32.dll" (ByVal lNetHandle As Integer) As Integer

    Public Declare Ansi Sub pp_npdate Lib "Keylib32.dll" (ByRef month As Integer, ByRef day As Integer, ByRef year As Integer, ByVal dop As Integer)

    Public Declare Ansi Function pp_password Lib "Keylib32.dll" (ByVal buffer As String) As Integer

    Public Declare Ansi Function pp_redir Lib "Keylib32.dll" (ByVal drive As String) As Integer

    Public Declare Ansi Function pp_semclose Lib "Keylib32.dll" (ByVal handle As Integer) As Integer

    ''' <summary>
    ''' pp_semcount and pp_semused have identical signatures, with the number returned by reference.
    ''' pp_semopen returns a semaphore handle through its last argument in the same position.
    ''' </summary>
    Public Declare Ansi Function pp_semcount Lib "Keylib32.dll" (ByVal handle As Integer, ByVal semtype As Integer, ByVal prefix_server As String, ByVal name As String, ByRef number As Integer) As Integer

    Public Declare Ansi Function pp_semopen Lib "Keylib32.dll" (ByVal handle As Integer, ByVal semtype As Integer, ByVal prefix_server As String, ByVal name As String, ByRef sem_handle As Integer) As Integer

    Public Declare Ansi Function pp_semtest Lib "Keylib32.dll" (ByVal handle As Integer) As Integer

    Public Declare Ansi Function pp_semused Lib "Keylib32.dll" (ByVal handle As Integer, ByVal semtype As Integer, ByVal prefix_server As String, ByVal name As String, ByRef number As Integer) As Integer

    Public Declare Ansi Function pp_setvarchar Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByVal buffer As String) As Integer

    ''' <summary>
    ''' Parameter order mirrors pp_getvardate, but every part here is passed by value.
    ''' </summary>
    Public Declare Ansi Function pp_setvardate Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByVal month_hours As Integer, ByVal day_minutes As Integer, ByVal year_seconds As Integer) As Integer

    Public Declare Ansi Function pp_setvarnum Lib "Keylib32.dll" (ByVal handle As Integer, ByVal var_no As Integer, ByVal Value As Integer) As Integer

    Public Declare Ansi Function pp_sysinfo Lib "Keylib32.dll" (ByVal flags As Integer) As Integer

    Public Declare Ansi Function pp_tcode Lib "Keylib32.dll" (ByVal number As Integer, ByVal cenum As Integer, ByVal computer As Integer, ByVal Seed As Integer) As Integer

    ''' <summary>
    ''' Takes a timestamp and a minute count by value. pp_timerstart below takes no arguments and
    ''' returns only an Integer.
    ''' </summary>
    Public Declare Ansi Function pp_timercheck Lib "Keylib32.dll" (ByVal timestamp As Integer, ByVal minutes As Integer) As Integer

    Public Declare Ansi Function pp_timerstart Lib "Keylib32.dll" () As Integer

    Public Declare Ansi Function pp_transfer Lib "Keylib32.dll" (ByVal handle As Integer, ByVal filename As String, ByVal password As String, ByVal comp_num As Integer) As Integer

    Public Declare Ansi Function pp_upddate Lib "Keylib32.dll" (ByVal handle As Integer, ByVal flag As Integer) As Integer

    ''' <summary>
    ''' Takes just a handle. As with most functions here, the outcome is reported only through the
    ''' Integer return value.
    ''' </summary>
    Public Declare Ansi Function pp_valdate Lib "Keylib32.dll" (ByVal handle As Integer) As Integer

End Class
