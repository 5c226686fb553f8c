' View model for one named spreadsheet range in a bindable tree, wrapping an ExcelMetaDataField.
' Header rows group child ranges in ChildRanges, and a child reports its error state up to its
' Parent. Add, delete and selection actions go out through handler delegates supplied by the
' owner. The tooltip is rebuilt on each read from the field's metadata and the current error,
' which is why changes to HasError and ErrorMessage also raise ToolTip.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Input
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Wpf.Models

Namespace Prilelia.Excelerator.Shared.UserControls.Helper
    Public Class BindableRangeDTO
        Inherits BaseViewModel

        ''' <summary>
        ''' OnAdd and OnDelete call these handlers without a null check, so the owner must set them
        ''' before either command runs.
        ''' </summary>
        Public Property AddRangeHandler As Action(Of Object)
        Public Property DeleteRangeHandler As Action(Of Object)
        Public Property SelectionChangeHandler As Action(Of BindableRangeDTO)

        Private _excelMetaDataField As ExcelMetaDataField
        Private _isHeader As Boolean
        Private _isOnSheet As Boolean

        Public Sub New(excelMetaDataField As ExcelMetaDataField)
            Me.New(excelMetaDataField, False)
        End Sub

        Public Sub New(excelMetaDataField As ExcelMetaDataField, isHeader As Boolean)
            _excelMetaDataField = excelMetaDataField
            _isHeader = isHeader
        End Sub

        Public ReadOnly Property ExcelMetaDataField As ExcelMetaDataField
            Get
                Return _excelMetaDataField
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _excelMetaDataField.Name
            End Get
        End Property

        Public ReadOnly Property IsDownloadOnly As Boolean
            Get
                ' Exact equality is used here, so this is true only when DownloadOnly is the sole
                ' special property set.
                Return If(ExcelMetaDataField Is Nothing, False, ExcelMetaDataField.ExcelData.SpecialProperties = ExcelSpecialProperties.DownloadOnly)
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                If ExcelMetaDataField Is Nothing Then Return String.Empty
                If IsHeader Then Return _excelMetaDataField.Description
                ' The Excel-specific description wins when it has text; otherwise the field's own
                ' description is used. Headers always use the field's own description.
                Return If(String.IsNullOrWhiteSpace(_excelMetaDataField.ExcelData.Description), _excelMetaDataField.Description, _excelMetaDataField.ExcelData.Description)
            End Get
        End Property

        Public ReadOnly Property IsHeader As Boolean
            Get
                Return _isHeader
            End Get
        End Property

        Public Property IsOnSheet As Boolean
            Get
                Return _isOnSheet
            End Get
            Set(value As Boolean)
                _isOnSheet = value
                OnPropertyChanged("IsOnSheet")
            End Set
        End Property

        ''' <summary>
        ''' Setting a child's error also sets its parent's, and so on up the chain. Setting False on
        ''' one child clears the parent's error too, even when other children still have errors.
        ''' </summary>
        Public Property HasError As Boolean
            Get
                Return _hasError
            End Get
            Set(value As Boolean)
                _hasError = value
                ' Unbelievable, but the grid's img col will not refresh unless its parent is updated.
                If Parent IsNot Nothing Then Parent.HasError = value

                OnPropertyChanged("HasError")
                OnPropertyChanged("ToolTip")
            End Set
        End Property

        Private _hasError As Boolean
        Public Property Parent As BindableRangeDTO

        ''' <summary>
        ''' The selection handler fires only when the value is set to True. Deselecting just raises
        ''' the change notification.
        ''' </summary>
        Public Property IsItemSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                _isSelected = value

                If _isSelected AndAlso SelectionChangeHandler IsNot Nothing Then
                    SelectionChangeHandler.Invoke(Me)
                End If

                OnPropertyChanged("IsItemSelected")
            End Set
        End Property
        Private _isSelected As Boolean

        Public ReadOnly Property ToolTip As String
            Get
                Return BuildToolTip()
            End Get
        End Property

        ''' <summary>
        ''' A header returns the special tooltip if it has text, otherwise e.g. "Orders ranges.
        ''' Click to expand.". A detail builds lines in order: special tooltip, range name,
        ''' description, download-only note, data type, length for strings with Length &gt; 0,
        ''' header/detail note, then any error with no trailing newline.
        ''' </summary>
        Private Function BuildToolTip() As String
            If _excelMetaDataField Is Nothing Then Return String.Empty
            Dim specialText As String = ExcelMetaDataField.ExcelData.Tooltip
            If IsHeader Then Return If(Not String.IsNullOrWhiteSpace(specialText), specialText, Description & " ranges.  Click to expand.")

            Dim sb As StringBuilder = New StringBuilder

            With sb
                If Not String.IsNullOrWhiteSpace(specialText) Then .AppendLine(ExcelMetaDataField.ExcelData.Tooltip)

                .AppendLine("Range Name: " & _excelMetaDataField.RangeName)
                If Not String.IsNullOrWhiteSpace(ExcelMetaDataField.Description) Then .AppendLine(ExcelMetaDataField.Description)
                ' A bitwise test, so the note appears whenever the DownloadOnly flag is among the
                ' special properties.
                If (_excelMetaDataField.ExcelData.SpecialProperties And ExcelSpecialProperties.DownloadOnly) <> 0 Then .AppendLine("Download only.  Changes will not be saved")

                .AppendLine("Data type: " & DataTypeDesc(_excelMetaDataField.PropertyType))
                If _excelMetaDataField.PropertyType = API.Types.MetaData.PropertyType.String AndAlso
                    _excelMetaDataField.Length > 0 Then

                    .AppendLine("Data length: " & _excelMetaDataField.Length)
                End If
                If _excelMetaDataField.ExcelData.CanBeHeader Then .AppendLine("This range can be header or detail")
                If HasError Then .Append("Error: " & ErrorMessage)
            End With

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Head, Detail and HeadAndDetail map to their labels. Any other value falls back to
        ''' "Detail".
        ''' </summary>
        Private Function HeadDetailDesc(headDetailInd As HeadDetailInd) As String
            Select Case headDetailInd
                Case HeadDetailInd.Head : Return "Header"
                Case HeadDetailInd.Detail : Return "Detail"
                Case HeadDetailInd.HeadAndDetail : Return "Header/Detail"
                Case Else
                    Return "Detail"
            End Select
        End Function

        ''' <summary>
        ''' Any type not listed, including an unknown value, is shown as "String".
        ''' </summary>
        Private Function DataTypeDesc(dataType As API.Types.MetaData.PropertyType) As String
            Select Case dataType
                Case API.Types.MetaData.PropertyType.String : Return "String"
                Case API.Types.MetaData.PropertyType.Double : Return "Double"
                Case API.Types.MetaData.PropertyType.Date : Return "Date"
                Case API.Types.MetaData.PropertyType.Integer : Return "Integer"
                Case API.Types.MetaData.PropertyType.Decimal : Return "Decimal"
                Case Else
                    Return "String"
            End Select
        End Function

        Private Sub OnDelete()
            DeleteRangeHandler.Invoke(Me)
        End Sub


        ''' <summary>
        ''' The range marks itself selected first, which fires SelectionChangeHandler before the add
        ''' or delete runs. When the range is not on the sheet, the delete handler is called instead
        ''' of the add handler.
        ''' </summary>
        Private Sub OnAdd()
            IsItemSelected = True
            If IsOnSheet Then
                AddRangeHandler.Invoke(Me)
            Else
                DeleteRangeHandler.Invoke(Me)
            End If
        End Sub

        ''' <summary>
        ''' Filled only for header rows. Children point back through Parent so that their errors
        ''' reach the header row.
        ''' </summary>
        Public Property ChildRanges As New ObservableCollection(Of BindableRangeDTO)

        Private _errorMessage As String

        ''' <summary>
        ''' The tooltip includes this text only while HasError is True, so ToolTip is raised as
        ''' well.
        ''' </summary>
        Public Property ErrorMessage As String
            Get
                Return _errorMessage
            End Get
            Set(value As String)
                _errorMessage = value
                OnPropertyChanged(NameOf(ErrorMessage))
                OnPropertyChanged(NameOf(ToolTip))
            End Set
        End Property

#Region "Commands"

        ''' <summary>
        ''' Created on first read and reused afterwards, so bindings always get the same command
        ''' instance.
        ''' </summary>
        Public ReadOnly Property AddCommand As ICommand
            Get
                If _addCommand Is Nothing Then
                    _addCommand = New RelayCommand(AddressOf OnAdd)
                End If
                Return _addCommand
            End Get
        End Property
        Private _addCommand As ICommand


        Public ReadOnly Property DeleteCommand As ICommand
            Get
                If _deleteCommand Is Nothing Then
                    _deleteCommand = New RelayCommand(AddressOf OnDelete)
                End If
                Return _deleteCommand
            End Get
        End Property
        Private _deleteCommand As ICommand

#End Region

    End Class
End Namespace
