' Backs the save-to-file options dialog. It loads the stored SaveToFileOption values from the
' options configuration provider into four bound properties, validates the path and format, and
' writes the values back when OK is pressed. Every property setter refreshes the OK command's
' can-execute state. The path and format setters also re-run their validators, which demand text
' only while saving to file is on and otherwise clear their entries from the status list.
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf.Enums
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Wpf.Core

Namespace Prilelia.Excelerator.Shared
Public Class FileSaveOptionsVM
    Inherits ValidationViewModel

    Private _IsSaveToFile As Boolean
    Private _IsPromptOnSave As Boolean
    Private _FilePath As String
    Private _FileFormat As String

    ''' <summary>
    ''' Runs the parameterless constructor first, so the buttons, caption and IsSaveToFile
    ''' subscription exist before LoadSettings pushes stored values through the setters; saving is
    ''' attached to OK only afterwards.
    ''' </summary>
    Sub New(optionsConfigurationProvider As IOptionsConfigurationProvider)

        MyClass.New

        _optionsConfigurationProvider = optionsConfigurationProvider

        LoadSettings()

        ActionOnOk = Sub(o) SaveSettings()

    End Sub

    Public Sub New()
        MyBase.New()

        Buttons = MessageBoxWindowButtons.OKCancel

        ' Turning saving on or off changes whether path and format are mandatory, so both
        ' validators are re-run to add or clear their errors.
        PropertyChangedSubscription.Create(Me, "IsSaveToFile", Sub()
                                                                   _IsFileFormatValid.Invoke()
                                                                   _IsFilePathValid.Invoke()
                                                               End Sub)

        Caption = "Save to file options"

    End Sub

    Public Property IsSaveToFile As Boolean
        Get
            Return _IsSaveToFile
        End Get
        Set(value As Boolean)
            SetPropertyValue(value, _IsSaveToFile, "IsSaveToFile")
            OKCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public Property IsPromptOnSave As Boolean
        Get
            Return _IsPromptOnSave
        End Get
        Set(value As Boolean)
            SetPropertyValue(value, _IsPromptOnSave, "IsPromptOnSave")
            OKCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' Held as a delegate so the FilePath setter and the IsSaveToFile subscription share one rule.
    ''' </summary>
    Dim _IsFilePathValid As New Action(Sub()
                                           If IsSaveToFile Then
                                               MyBase.ValidateMandatoryString(FilePath, "FilePath", "You must enter a file path")
                                           Else
                                               ClearFromStatusList("FilePath")
                                           End If
                                       End Sub)
    Public Property FilePath As String
        Get
            Return _FilePath
        End Get

        Set(value As String)
            SetPropertyValue(value, _FilePath, "FilePath")
            _IsFilePathValid.Invoke()
            OKCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Dim _IsFileFormatValid As New Action(Sub()
                                             If IsSaveToFile Then
                                                 MyBase.ValidateMandatoryString(FileFormat, "FileFormat", "You must enter a file format")
                                             Else
                                                 ClearFromStatusList("FileFormat")
                                             End If
                                         End Sub)

    Public Property FileFormat As String

        Get
            Return _FileFormat
        End Get
        Set(value As String)
            SetPropertyValue(value, _FileFormat, "FileFormat")
            _IsFileFormatValid.Invoke()
            OKCommand.RaiseCanExecuteChanged()
        End Set
    End Property


    Private _optionsConfigurationProvider As IOptionsConfigurationProvider

    ''' <summary>
    ''' IsSaveToFile is always written, but path, format and prompt are written only when saving is
    ''' on, so turning saving off keeps the previously stored values in the options.
    ''' </summary>
    Private Sub SaveSettings()
        Dim options = _optionsConfigurationProvider.Options
        options.SaveToFileOption.IsSaveToFile = IsSaveToFile

        If IsSaveToFile Then
            options.SaveToFileOption.FilePath = FilePath
            options.SaveToFileOption.FileFormat = FileFormat
            options.SaveToFileOption.IsPromptOnSave = IsPromptOnSave
        End If

        _optionsConfigurationProvider.Save(options)
    End Sub

    Private Sub LoadSettings()
        Dim fileSaveOptions = _optionsConfigurationProvider.Options.SaveToFileOption

        ' IsSaveToFile is set first so the path and format validators, run by their setters,
        ' already know whether those values are mandatory.
        IsSaveToFile = fileSaveOptions.IsSaveToFile
        FilePath = fileSaveOptions.FilePath
        FileFormat = fileSaveOptions.FileFormat
        IsPromptOnSave = fileSaveOptions.IsPromptOnSave
    End Sub

End Class
End Namespace
