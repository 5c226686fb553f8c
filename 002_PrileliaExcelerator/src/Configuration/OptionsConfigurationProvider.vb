' Exposes one application's options as an ApplicationOptionsSection, with typed getters over it.
' Every read of Options loads the section fresh through OptionsConfigurationService and merges it
' with the list returned by GetOptionsFunc. ApplicationName and GetOptionsFunc must therefore be
' set before any getter is called. Save writes a section back through the same service. Getters
' without a default throw when the key is absent, while the overloads with a default return it.
Imports Prilelia.Excelerator.Interfaces
Namespace Prilelia.Excelerator.Configuration
Public Class OptionsConfigurationProvider : Implements IExceleratorConfigProvider
    Public Property GetOptionsFunc As Func(Of List(Of ApplicationElement)) Implements IExceleratorConfigProvider.GetOptionsFunc
    Public Property SupportPreviousRanges As Boolean Implements IExceleratorConfigProvider.SupportPreviousRanges

    Public Property ApplicationName As String Implements IExceleratorConfigProvider.ApplicationName

    Public Sub New()

    End Sub
    Public Sub New(getOptionsFunc As Func(Of List(Of ApplicationElement)), supportPreviousRanges As Boolean)
        Me.GetOptionsFunc = getOptionsFunc
        Me.SupportPreviousRanges = supportPreviousRanges
    End Sub

    ''' <summary>
    ''' The setter ignores its value. Each get reloads and re-merges, so every typed getter call
    ''' invokes GetOptionsFunc again, and edits to a returned section persist only through Save.
    ''' </summary>
    Public Property Options As ApplicationOptionsSection Implements IExceleratorConfigProvider.Options
        Get
            Return CreateApplicationSection()
        End Get
        Set(value As ApplicationOptionsSection)
        End Set
    End Property

    Public Sub Save(item As ApplicationOptionsSection) Implements IExceleratorConfigProvider.Save
        Dim optionsService As New OptionsConfigurationService(Of ApplicationOptionsSection)(ApplicationName)
        optionsService.SaveConfig(item)

    End Sub

    Protected Overridable Function CreateApplicationSection() As ApplicationOptionsSection
        Dim optionsService As New OptionsConfigurationService(Of ApplicationOptionsSection)(ApplicationName)
        Dim applicationSection As ApplicationOptionsSection = optionsService.GetConfig

        MergeApplicationKeys(applicationSection)

        Return applicationSection
    End Function
    Protected Overridable Sub MergeApplicationKeys(applicationSection As Configuration.ApplicationOptionsSection)
        Dim amendableOptions = GetOptionsFunc.Invoke()
        ' The insert changes the very list GetOptionsFunc returned and puts the range option
        ' first.
        If SupportPreviousRanges Then
            amendableOptions.Insert(0, New ApplicationElement() With {
                                    .Key = "UseOldRangeFormat",
                                    .Description = "Use old range format?"
                                })
        End If
        'add default options that are not already set and change existing key scope to user
        For Each anOption In amendableOptions

            ' Returns Nothing when the stored section lacks the key, as the next check relies on.
            Dim opt = applicationSection.Keys(anOption.Key)

            If opt Is Nothing Then
                ' The definition object itself is added, so a new key starts with whatever values
                ' the definition carries.
                applicationSection.Keys.Add(anOption)


            Else
                ' A key that is already stored keeps its stored value but is forced to user scope.
                opt.Scope = OptionScopeEnum.User
            End If

        Next

        'Remove options that Units have deleted
        Dim similarKeys = applicationSection.Keys.Cast(Of Object).Select(Function(item) DirectCast(item, ApplicationElement)).Where(Function(item) amendableOptions.Where(Function(value) value.Key = item.Key).Count = 0).ToList()

        ' Stored keys not in amendableOptions are gathered into a list first, so the collection
        ' isn't changed while being scanned. Stored A, B and C with options A and C removes B.
        For Each similarKey In similarKeys
            applicationSection.Keys.Remove(similarKey)
        Next

        If SupportPreviousRanges AndAlso applicationSection.Keys("UseOldRangeFormat") Is Nothing Then
            applicationSection.Keys.Add(
                                    New Configuration.ApplicationElement() With {
                                        .Key = "UseOldRangeFormat",
                                        .Description = "Use old range format?"
                                    })
        End If

    End Sub
    Public Property UseServerTemplate As Boolean Implements IExceleratorConfigProvider.UseServerTemplate

    Public Function GetBooleanValue(key As String) As Boolean Implements IExceleratorConfigProvider.GetBooleanValue
        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Throw New Exception(String.Format("Option {0} not found", key))
        End If
        Dim retVal As Boolean
        Dim value = opt.KeyValue

        ' For example, " y " becomes "Y" and gives True, while "yes", "1" and blank all give
        ' False.
        If String.IsNullOrWhiteSpace(value) Then
            retVal = False
        Else
            value = value.Trim.ToUpper

            If value = "TRUE" OrElse value = "Y" Then
                retVal = True
            Else
                retVal = False
            End If

        End If
        Return retVal

    End Function

    ''' <summary>
    ''' The default applies only to a missing key. A present key with a blank value still gives
    ''' False.
    ''' </summary>
    Public Function GetBooleanValue(key As String, defaultVal As Boolean) As Boolean Implements IExceleratorConfigProvider.GetBooleanValue

        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Return defaultVal
        End If
        Dim retVal As Boolean
        Dim value = opt.KeyValue

        If String.IsNullOrWhiteSpace(value) Then
            retVal = False
        Else
            value = value.Trim.ToUpper

            If value = "TRUE" OrElse value = "Y" Then
                retVal = True
            Else
                retVal = False
            End If

        End If
        Return retVal

    End Function

    Public Function GetDoubleValue(key As String) As Double Implements IExceleratorConfigProvider.GetDoubleValue
        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Throw New Exception(String.Format("Option {0} not found", key))
        End If

        Dim value = opt.KeyValue
        ' A non-numeric or empty value yields 0 rather than an exception.
        If IsNumeric(value) Then
            Return CDbl(value)
        Else
            Return 0
        End If

    End Function

    Public Function GetDoubleValue(key As String, defaultVal As Double) As Double Implements IExceleratorConfigProvider.GetDoubleValue
        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Return defaultVal
        End If

        Dim value = opt.KeyValue
        ' As in the boolean overload, defaultVal covers only a missing key. A present but
        ' non-numeric value gives 0.
        If IsNumeric(value) Then
            Return CDbl(value)
        Else
            Return 0
        End If

    End Function

    Public Function GetIntegerValue(key As String) As Integer Implements IExceleratorConfigProvider.GetIntegerValue
        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Throw New Exception(String.Format("Option {0} not found", key))
        End If

        Dim value = opt.KeyValue
        If IsNumeric(value) Then
            ' CInt rounds halves to even, so "2.5" gives 2 and "3.5" gives 4. A value outside
            ' Integer range throws OverflowException.
            Return CInt(value)
        Else
            Return 0
        End If

    End Function

    Public Function GetIntegerValue(key As String, defaultVal As Integer) As Integer Implements IExceleratorConfigProvider.GetIntegerValue
        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Return defaultVal
        End If

        Dim value = opt.KeyValue
        ' A non-numeric value gives 0 here, not defaultVal.
        If IsNumeric(value) Then
            Return CInt(value)
        Else
            Return 0
        End If

    End Function

    Public Function GetStringValue(key As String) As String Implements IExceleratorConfigProvider.GetStringValue
        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Throw New Exception(String.Format("Option {0} not found", key))
        End If

        Dim value = opt.KeyValue
        ' Callers never receive Nothing for a present key.
        If value Is Nothing Then
            value = String.Empty
        End If

        Return value

    End Function

    Public Function GetStringValue(key As String, defaultVal As String) As String Implements IExceleratorConfigProvider.GetStringValue
        Dim opt = Options.Keys(key)
        If opt Is Nothing Then
            Return defaultVal
        End If

        Dim value = opt.KeyValue
        ' A present key with a Nothing value returns an empty string, not defaultVal.
        If value Is Nothing Then
            value = String.Empty
        End If

        Return value

    End Function
End Class
End Namespace
