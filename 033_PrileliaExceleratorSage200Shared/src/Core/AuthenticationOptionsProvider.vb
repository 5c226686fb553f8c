Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Configuration.Interfaces

Namespace Prilelia.Excelerator.Sage200.Shared.Core
Public Class AuthenticationOptionsProvider
    ''' <summary>
    ''' Key handed to clsDES both when Save encrypts the password and when GetStringValue decrypts
    ''' it, so both sides must use the same value.
    ''' </summary>
    Private Const SaveEncryptKey As String = "YOUR_KEY"

    Public Property ApplicationName As String
        Get
            Return "Sage200Authentication"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Each read calls CreateApplicationSection and loads the section again, and every member below
    ''' reads keys through this property, so each lookup goes back to the saved configuration.
    ''' </summary>
    Public Property Options As ApplicationOptionsSection
        Get
            Return (CreateApplicationSection())
        End Get
        Set(value As ApplicationOptionsSection)

        End Set
    End Property

    ''' <summary>
    ''' Loads the section named by ApplicationName and adds any of the five login keys it lacks, so
    ''' later Keys(...) lookups for these names find an element; the added keys are not saved here.
    ''' </summary>
    Private Function CreateApplicationSection() As ApplicationOptionsSection
        Dim service = New OptionsConfigurationService(Of ApplicationOptionsSection)(ApplicationName)
        Dim applicationSection = service.GetConfig()
        If applicationSection.Keys("User") Is Nothing Then
            applicationSection.Keys.Add(New ApplicationElement() With {.Key = "User", .Description = "User Name", .Scope = OptionScopeEnum.Application, .ValueType = ValueType.String})
        End If

        If applicationSection.Keys("Password") Is Nothing Then
            applicationSection.Keys.Add(New ApplicationElement() With {.Key = "Password", .Description = "Password", .Scope = OptionScopeEnum.Application, .ValueType = ValueType.String})
        End If

        If applicationSection.Keys("RememberMe") Is Nothing Then
            applicationSection.Keys.Add(New ApplicationElement() With {.Key = "RememberMe", .Description = "Remember Me", .Scope = OptionScopeEnum.Application, .ValueType = ValueType.Boolean})
        End If

        If applicationSection.Keys("AutoLogin") Is Nothing Then
            applicationSection.Keys.Add(New ApplicationElement() With {.Key = "AutoLogin", .Description = "Auto Login", .Scope = OptionScopeEnum.Application, .ValueType = ValueType.Boolean})
        End If

        If applicationSection.Keys("CompanyName") Is Nothing Then
            applicationSection.Keys.Add(New ApplicationElement() With {.Key = "CompanyName", .Description = "Company Name", .Scope = OptionScopeEnum.Application, .ValueType = ValueType.String})
        End If

        Return (applicationSection)
    End Function

    Public Sub Save(item As ApplicationOptionsSection)
        Dim config = New OptionsConfigurationService(Of ApplicationOptionsSection)(ApplicationName)
        ' Read before SaveConfig overwrites the stored section: whether RememberMe was already on,
        ' meaning the stored password is encrypted, and that stored password.
        Dim wasEncrypted = GetBooleanValue("RememberMe")
        Dim storedPassword = Me.Options.Keys("Password").KeyValue
        config.SaveConfig(item)

        ' Options now reads the newly saved section. For example, if RememberMe stays on and the
        ' password field still holds the stored ciphertext, encryption is skipped, which avoids
        ' encrypting it twice; a newly typed password differs, so it is encrypted and saved a
        ' second time.
        If GetBooleanValue("RememberMe") Then
            Dim crypt = New Prilelia.Excelerator.Sage200.Shared.Security.clsDES(SaveEncryptKey)
            Dim section = Me.Options
            If Not (wasEncrypted AndAlso String.Equals(section.Keys("Password").KeyValue, storedPassword)) Then
                section.Keys("Password").KeyValue = crypt.StringEncrypt(section.Keys("Password").KeyValue)
                config.SaveConfig(section)
            End If
        End If
    End Sub

    Public Property UseServerTemplate As Boolean
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Trims and upper-cases the value, so " true ", "True" and "y" give True, while "Yes", "1",
    ''' blank or Nothing give False.
    ''' </summary>
    Public Function GetBooleanValue(key As String) As Boolean
        Dim value = Me.Options.Keys(key).KeyValue
        If String.IsNullOrWhiteSpace(value) Then Return False
        value = value.Trim().ToUpper()
        Return value = "TRUE" OrElse value = "Y"
    End Function

    ''' <summary>
    ''' Only "Password" is decrypted, and only while RememberMe reads True; every other key returns
    ''' its stored text unchanged.
    ''' </summary>
    Public Function GetStringValue(key As String) As String
        Dim value = Me.Options.Keys(key).KeyValue
        If key.Equals("Password") AndAlso GetBooleanValue("RememberMe") Then
            Dim crypt = New Prilelia.Excelerator.Sage200.Shared.Security.clsDES(SaveEncryptKey)
            Return crypt.StringDecrypt(value)
        End If

        Return (Me.Options.Keys(key).KeyValue)
    End Function
End Class


End Namespace
