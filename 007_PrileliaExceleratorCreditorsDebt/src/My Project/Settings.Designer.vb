Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The download form's last choices (DownloadForm.SaveForm writes them), kept per user.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property FromAccount() As String
            Get
                Return CType(Me("FromAccount"), String)
            End Get
            Set(value As String)
                Me("FromAccount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ToAccount() As String
            Get
                Return CType(Me("ToAccount"), String)
            End Get
            Set(value As String)
                Me("ToAccount") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property AsOfTodayDate() As Boolean
            Get
                Return CType(Me("AsOfTodayDate"), Boolean)
            End Get
            Set(value As Boolean)
                Me("AsOfTodayDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property UseRetrospectiveDate() As Boolean
            Get
                Return CType(Me("UseRetrospectiveDate"), Boolean)
            End Get
            Set(value As Boolean)
                Me("UseRetrospectiveDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property RetrospectiveDate() As Date
            Get
                Return CType(Me("RetrospectiveDate"), Date)
            End Get
            Set(value As Date)
                Me("RetrospectiveDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property IsInvoiceDate() As Boolean
            Get
                Return CType(Me("IsInvoiceDate"), Boolean)
            End Get
            Set(value As Boolean)
                Me("IsInvoiceDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property IsDueDate() As Boolean
            Get
                Return CType(Me("IsDueDate"), Boolean)
            End Get
            Set(value As Boolean)
                Me("IsDueDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property Period1() As Date
            Get
                Return CType(Me("Period1"), Date)
            End Get
            Set(value As Date)
                Me("Period1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property Period2() As Date
            Get
                Return CType(Me("Period2"), Date)
            End Get
            Set(value As Date)
                Me("Period2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property Period3() As Date
            Get
                Return CType(Me("Period3"), Date)
            End Get
            Set(value As Date)
                Me("Period3") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2000-01-01")>
        Public Property Period4() As Date
            Get
                Return CType(Me("Period4"), Date)
            End Get
            Set(value As Date)
                Me("Period4") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property UpdatePeriodDatesOnChange() As Boolean
            Get
                Return CType(Me("UpdatePeriodDatesOnChange"), Boolean)
            End Get
            Set(value As Boolean)
                Me("UpdatePeriodDatesOnChange") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property ReverseNormalOrderDate() As Boolean
            Get
                Return CType(Me("ReverseNormalOrderDate"), Boolean)
            End Get
            Set(value As Boolean)
                Me("ReverseNormalOrderDate") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Prilelia.Excelerator.CreditorsDebtors.My.MySettings
            Get
                Return Global.Prilelia.Excelerator.CreditorsDebtors.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
