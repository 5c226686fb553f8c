' View model for a save-file confirmation dialog: the constructor presets the caption and OK
' button text, and FilePath and FileName pass each new value through the base class's
' mandatory-string validation with its own error message and property name.
Imports Prilelia.Excelerator.UI.ViewModels
Namespace Prilelia.Excelerator.[Shared]
Public Class FileSaveConfirmationVM
    Inherits ValidationViewModel
    Public Sub New()
        MyBase.New
        ' Set some defaults for this Viewmodel
        Caption = "Save File"
        OKButtonCaption = "Save"
    End Sub
    Public Property FilePath As String
        Get
            Return _filePath
        End Get
        Set
            SetAndValidateMandatoryString(Value, _filePath, "You must enter a file path", "FilePath")
        End Set
    End Property
    Private Property _filePath As String


    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set
            SetAndValidateMandatoryString(Value, _fileName, "You must enter a file name", "FileName")
        End Set
    End Property
    Private Property _fileName As String

End Class
End Namespace
