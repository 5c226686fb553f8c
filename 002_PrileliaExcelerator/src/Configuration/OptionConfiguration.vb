' Holds one module's option definitions and reads or writes that module's option values as a
' serialized List(Of OptionsListDTO) in an Options.config file under local application data.
' GetAmendableOptions filters the definitions down to user- and role-scoped ones. SaveOptions
' checks that every value's key is defined, creates the module folder and then writes the file.
' GetOptions reads the same file back. The definition list and module name must be set, through
' the second constructor or the properties, before saving.
Imports Prilelia.Excelerator.Interfaces
Namespace Prilelia.Excelerator.Configuration
Public Class OptionConfiguration : Implements IOptionConfiguration
    Private _moduleName As String
    Private _optionDefinitionList As OptionDefinitionList

    Public Sub New()

    End Sub

    Public Property ModuleName As String
        Get

            Return _moduleName
        End Get
        Set(value As String)
            _moduleName = value
        End Set
    End Property
    Public Sub New(optionDefinitionList As OptionDefinitionList, ModuleName As String)
        _optionDefinitionList = optionDefinitionList
        _moduleName = ModuleName
    End Sub

    Public Function GetAmendableOptions() As OptionDefinitionList Implements IOptionConfiguration.GetAmendableOptions
        ' The returned list is new, but it holds the same definition objects as the stored list.
        ' Adding to or removing from it leaves the definitions alone.
        Dim returnVal As New OptionDefinitionList
        For Each itm In _optionDefinitionList.Where(Function(op1) op1.Scope = OptionScopeEnum.User Or op1.Scope = OptionScopeEnum.Role)
            returnVal.Add(itm)
        Next
        Return returnVal
    End Function
    Private Shared ReadOnly Property GetFile(ByVal moduleName As String) As String
        Get
            ' UserConfigPath already ends with "\", so module "Sales" gives
            ' ...\Prilelia\Excelerator\Sales\Options.config.
            Return UserConfigPath() & moduleName & "\Options.config"
        End Get

    End Property

    Public Function GetOptions() As List(Of OptionsListDTO) Implements IOptionConfiguration.GetOptions
        Try
            ' A missing or unreadable file surfaces as the serializer's exception; the bare Throw
            ' keeps its original stack trace.
            Return ObjectXMLWCFSerializer(Of List(Of OptionsListDTO)).Load(GetFile(_moduleName))
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Sub SaveOptions(optionValues As List(Of OptionsListDTO)) Implements IOptionConfiguration.SaveOptions
        ' The check goes through the property rather than the field, so an unset list becomes
        ' empty and fails here with this message instead of a null reference later.
        If OptionDefinitionList Is Nothing OrElse OptionDefinitionList.Count = 0 Then
            Throw New Exception("OptionDefinitionList not set")
        End If
        ' Every key is checked before anything is written, so one unknown key throws and leaves
        ' the existing file untouched.
        For Each opt In optionValues
            If Not _optionDefinitionList.Contains(opt.Key) Then
                Throw New ArgumentException("Option " & opt.Key & " not found on option list")
            End If
            Dim cScope = _optionDefinitionList.Item(opt.Key).Scope
        Next
        Try
            Dim moduleNamePath = UserConfigPath() & "\" & _moduleName
            ' The module folder must exist before Save writes Options.config into it.
            If Not My.Computer.FileSystem.DirectoryExists(moduleNamePath) Then
                My.Computer.FileSystem.CreateDirectory(moduleNamePath)
            End If
            ObjectXMLWCFSerializer(Of List(Of OptionsListDTO)).Save(optionValues, GetFile(_moduleName))
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Ends with a separator, so callers append the module name directly.
    ''' </summary>
    Public Shared Function UserConfigPath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Prilelia\Excelerator\"
    End Function

    Public Property OptionDefinitionList As OptionDefinitionList Implements IOptionConfiguration.OptionDefinitionList
        Get
            ' The getter never returns Nothing and creates an empty list on first read.
            If _optionDefinitionList Is Nothing Then
                _optionDefinitionList = New OptionDefinitionList
            End If
            Return _optionDefinitionList
        End Get
        Set(value As OptionDefinitionList)
            _optionDefinitionList = value
        End Set
    End Property
End Class

''' <summary>
''' When serialized with the data contract serializer, the dictionary is written as an
''' ExceleratorOption element, with one OptionItem element per entry.
''' </summary>
<Runtime.Serialization.CollectionDataContract(Name:="ExceleratorOption", ItemName:="OptionItem")>
Public Class OptionValueList : Inherits Dictionary(Of String, String)

End Class

End Namespace
