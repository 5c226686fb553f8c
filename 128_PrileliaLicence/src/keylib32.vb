''' <summary>
''' Forwards each call unchanged to keylib32Unsafe and returns its result, exposing the same names
''' and parameter lists publicly. The module holds no state and adds no checks, so inputs, return
''' codes and any errors are exactly those of keylib32Unsafe. ByRef parameters are passed straight
''' through, so any values keylib32Unsafe writes to them reach the caller's variables. Integer
''' handle parameters are shared across the calls; pp_lfopen and pp_lfalias take a handle ByRef,
''' while the other members take it by value.
''' </summary>
Public Module keylib32

    ''' <summary>
    ''' The date is passed in three ByRef parts, so any change keylib32Unsafe makes to them updates
    ''' the caller's variables; days is passed by value.
    ''' </summary>
    Public Sub pp_adddays(ByRef month As Integer, ByRef day As Integer, ByRef year As Integer, days As Integer)
        keylib32Unsafe.pp_adddays(month, day, year, days)
    End Sub

    Public Function pp_cenum() As Integer
        Return keylib32Unsafe.pp_cenum()
    End Function

    ''' <summary>
    ''' filename and hard_drive are ByRef, so a literal passed here gives keylib32Unsafe a temporary
    ''' copy and any value written to it is lost.
    ''' </summary>
    Public Function pp_compno(cnotype As Integer, ByRef filename As String, ByRef hard_drive As String) As Integer
        Return keylib32Unsafe.pp_compno(cnotype, filename, hard_drive)
    End Function

    Public Function pp_copyadd(handle As Integer, flags As Integer, comp_num As Integer) As Integer
        Return keylib32Unsafe.pp_copyadd(handle, flags, comp_num)
    End Function

    Public Function pp_copycheckth(handle As Integer, action As Integer, comp_num As Integer,
                                   threshold As Integer) As Integer
        Return keylib32Unsafe.pp_copycheckth(handle, action, comp_num, threshold)
    End Function

    Public Function pp_copydelete(handle As Integer, comp_num As Integer) As Integer
        Return keylib32Unsafe.pp_copydelete(handle, comp_num)
    End Function

    ''' <summary>
    ''' comp_num is ByRef and slot is by value, so the caller reads the result for the given slot
    ''' from its own variable.
    ''' </summary>
    Public Function pp_copyget(handle As Integer, slot As Integer, ByRef comp_num As Integer) As Integer
        Return keylib32Unsafe.pp_copyget(handle, slot, comp_num)
    End Function

    ''' <summary>
    ''' Nothing is returned; the message can only come back through the ByRef buffer.
    ''' </summary>
    Public Sub pp_errorstr(number As Integer, ByRef buffer As String)
        keylib32Unsafe.pp_errorstr(number, buffer)
    End Sub

    Public Function pp_expired(handle As Integer) As Integer
        Return keylib32Unsafe.pp_expired(handle)
    End Function

    ''' <summary>
    ''' All four date parts are ByRef, so the caller must pass variables to receive them.
    ''' </summary>
    Public Sub pp_getdate(ByRef month As Integer, ByRef day As Integer, ByRef year As Integer, ByRef dayofweek As Integer)
        keylib32Unsafe.pp_getdate(month, day, year, dayofweek)
    End Sub

    Public Function pp_getvarchar(handle As Integer, var_no As Integer, ByRef buffer As String) As Integer
        Return keylib32Unsafe.pp_getvarchar(handle, var_no, buffer)
    End Function

    ''' <summary>
    ''' The three date or time parts are ByRef here, while pp_setvardate takes the same three by
    ''' value.
    ''' </summary>
    Public Function pp_getvardate(handle As Integer, var_no As Integer, ByRef month_hours As Integer,
                                  ByRef day_minutes As Integer, ByRef year_seconds As Integer) As Integer
        Return keylib32Unsafe.pp_getvardate(handle, var_no, month_hours, day_minutes, year_seconds)
    End Function

    Public Function pp_getvarnum(handle As Integer, var_no As Integer, ByRef Value As Integer) As Integer
        Return keylib32Unsafe.pp_getvarnum(handle, var_no, Value)
    End Function

    Public Function pp_lfalias(handle As Integer, ByRef filename As String, lfflags As Integer,
                               lftype As Integer, ByRef password As String, ByRef recenthandle As Integer) As Integer
        Return keylib32Unsafe.pp_lfalias(handle, filename, lfflags, lftype, password, recenthandle)
    End Function

    ''' <summary>
    ''' filename, password and handle are all ByRef, so changes to any of them reach the caller.
    ''' </summary>
    Public Function pp_lfopen(ByRef filename As String, lfflags As Integer, lftype As Integer, ByRef password As String,
                              ByRef handle As Integer) As Integer
        Return keylib32Unsafe.pp_lfopen(filename, lfflags, lftype, password, handle)
    End Function

    Public Function pp_libtest(testnum As Integer) As Integer
        Return keylib32Unsafe.pp_libtest(testnum)
    End Function

    Public Function pp_ndecrypt(number As Integer, Seed As Integer) As Integer
        Return keylib32Unsafe.pp_ndecrypt(number, Seed)
    End Function

    ''' <summary>
    ''' buffer is ByRef even though this call writes a value, so keylib32Unsafe may also change the
    ''' caller's string.
    ''' </summary>
    Public Function pp_setvarchar(handle As Integer, var_no As Integer, ByRef buffer As String) As Integer
        Return keylib32Unsafe.pp_setvarchar(handle, var_no, buffer)
    End Function

    Public Function pp_setvardate(handle As Integer, var_no As Integer, month_hours As Integer,
                                  day_minutes As Integer, year_seconds As Integer) As Integer
        Return keylib32Unsafe.pp_setvardate(handle, var_no, month_hours, day_minutes, year_seconds)
    End Function

    Public Function pp_setvarnum(handle As Integer, var_no As Integer, Value As Integer) As Integer
        Return keylib32Unsafe.pp_setvarnum(handle, var_no, Value)
    End Function

    Public Function pp_sysinfo(flags As Integer) As Integer
        Return keylib32Unsafe.pp_sysinfo(flags)
    End Function

    Public Function pp_tcode(number As Integer, cenum As Integer, computer As Integer, Seed As Integer) As Integer
        Return keylib32Unsafe.pp_tcode(number, cenum, computer, Seed)
    End Function

    Public Function pp_upddate(handle As Integer, flag As Integer) As Integer
        Return keylib32Unsafe.pp_upddate(handle, flag)
    End Function

    Public Function pp_valdate(handle As Integer) As Integer
        Return keylib32Unsafe.pp_valdate(handle)
    End Function

End Module
