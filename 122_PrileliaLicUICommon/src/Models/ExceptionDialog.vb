' Backs an exception dialog. The view model turns an exception into a list of ExceptionLine
' name/description pairs, nests inner exceptions under an "InnerException" line, and collects a
' plain-text dump of each level for the clipboard. ShowDetail drives the detail toggle and sets
' the dialog height, the exception control's visibility and the button label together. The copy
' and toggle commands are built as new RelayCommand instances on every read. ShowDetailCommand is
' a separate ICommand that only flips its own flag.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Input

Namespace Models
    ''' <summary>
    ''' One row of the dialog's exception tree. InnerException holds the rows of a nested exception
    ''' and is created empty on first read.
    ''' </summary>
    Public Class ExceptionLine
        Implements IExceptionLine


        Public ReadOnly Property Name As String Implements IExceptionLine.Name
        Public ReadOnly Property Description As String Implements IExceptionLine.Description


        Private _innerException As IList(Of IExceptionLine)
        Public ReadOnly Property InnerException As IList(Of IExceptionLine) Implements IExceptionLine.InnerException
            Get
                If _innerException Is Nothing Then
                    _innerException = New List(Of IExceptionLine)
                End If
                Return _innerException
            End Get
        End Property

        ''' <summary>
        ''' Name and Description are read-only auto-properties, so the constructor writes their
        ''' backing fields directly.
        ''' </summary>
        Public Sub New(name As String, desc As String)
            _Name = name
            _Description = desc
        End Sub
    End Class
    Public Class ExceptionDialogViewModel
        Inherits BaseViewModel

        ''' <summary>
        ''' Shared by ShowDetail and ShowDetailContent: False gives the label "Show Detail", and
        ''' True gives "Hide Detail".
        ''' </summary>
        Private _ShowDetail As Boolean
        Public ReadOnly Property ShowDetailContent As String
            Get
                If _ShowDetail = False Then Return "Show Detail"
                Return "Hide Detail"
            End Get
        End Property

        Private _ExceptionList As IList(Of IExceptionLine)
        Public ReadOnly Property ExceptionList As IList(Of IExceptionLine)
            Get
                Return _ExceptionList
            End Get
        End Property
        ''' <summary>
        ''' Creates a small model dialog.
        ''' </summary>
        Public Sub New(ex As Exception, extraMessage As String)
            ' Chaining to Me.New() first runs the field initializers, so ExceptionInformationList
            ' exists before BuildTreeLayer adds to it. ex must not be Nothing, because ex.Message
            ' is read. Setting ShowDetail to False leaves the field unchanged, but the setter
            ' still sets the height to 210 and hides the control.
            Me.New()
            Me.DisplayName = "Exception"
            ErrorHeading = extraMessage
            ErrorDescription = ex.Message
            ShowDetail = False
            UserControlWidth = 600

            _ExceptionList = New List(Of IExceptionLine)
            BuildTreeLayer(ex, _ExceptionList)

        End Sub

        ''' <summary>
        ''' Adds one ExceptionLine to parent for each public property with a non-null value. It
        ''' recurses into InnerException and formats Data as key/value rows. Only the remaining
        ''' properties are appended, name then value, to this level's clipboard text.
        ''' </summary>
        Private Sub BuildTreeLayer(e As Exception, parent As IList(Of IExceptionLine))
            Dim exceptionInfoString As String = vbLf + vbCr + vbLf + vbCr + e.GetType.ToString + vbLf + vbCr + vbLf + vbCr
            Dim exceptionProperties() As Reflection.PropertyInfo = e.GetType.GetProperties
            Dim currentParent As IList(Of IExceptionLine) = parent
            For Each item In exceptionProperties
                Dim propertyLine As ExceptionLine = Nothing


                Dim ourValue As Object = item.GetValue(e)
                If ourValue Is Nothing = False Then
                    'check whether it's the inner exception, if it is, we need to recurse
                    If item.Name = "InnerException" Then
                        propertyLine = New ExceptionLine(item.Name, "Exception")
                        ' The nested exception's rows go into this line's own list, so the tree
                        ' mirrors the exception chain.
                        BuildTreeLayer(e.InnerException, propertyLine.InnerException)
                    ElseIf item.Name = "Data" Then
                        ' An empty Data dictionary yields a line with an empty description.
                        Dim ourSb As StringBuilder = New StringBuilder
                        'do data rows thing
                        If e.Data.Count > 0 Then
                            Dim dataEnumerator As IDictionaryEnumerator = e.Data.GetEnumerator

                            While dataEnumerator.MoveNext
                                Dim entry As DictionaryEntry = dataEnumerator.Current
                                ' The quoted key is left-aligned in 20 characters. Key id with
                                ' value 5 gives "Key: 'id'", then 16 padding spaces, six more
                                ' spaces and "Value: 5".
                                ourSb.AppendLine(String.Format("Key: {0,-20}      Value: {1}", "'" + entry.Key.ToString + "'", entry.Value))


                            End While
                        End If
                        propertyLine = New ExceptionLine(item.Name, ourSb.ToString)
                    Else
                        propertyLine = New ExceptionLine(item.Name, ourValue.ToString)
                        exceptionInfoString += propertyLine.Name + vbLf + vbCr + vbLf + vbCr + propertyLine.Description + vbLf + vbCr + vbLf + vbCr
                    End If

                    currentParent.Add(propertyLine)
                End If

            Next
            ' This runs after the loop, so with recursion the inner exception's text is stored
            ' before the outer one's, and the clipboard lists the innermost level first.
            ExceptionInformationList.Add(exceptionInfoString)

        End Sub
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Holds one text block per exception level, in the order in which BuildTreeLayer finishes
        ''' them.
        ''' </summary>
        Private ExceptionInformationList As List(Of String) = New List(Of String)

        Private _ErrorHeading As String
        ''' <summary>
        ''' The plain setter raises no PropertyChanged, so changes made after the view binds are not
        ''' announced to it.
        ''' </summary>
        Public Property ErrorHeading As String

            Get
                Return _ErrorHeading
            End Get
            Set(value As String)
                _ErrorHeading = value
            End Set
        End Property

        Private _ErrorDescription As String
        Public Property ErrorDescription As String
            Get
                Return _ErrorDescription
            End Get
            Set(value As String)
                _ErrorDescription = value
            End Set
        End Property

        Public ReadOnly Property CopyToClipboardCommand As System.Windows.Input.ICommand
            Get
                ' The clipboard text is the heading, two LF/CR pairs, then every stored level in
                ' list order. Afterwards ShowCopied becomes True and raises its change.
                Return New Prilelia.Wpf.RelayCommand(Sub()
                                                   Dim clipText As String = ErrorHeading + vbLf + vbCr + vbLf + vbCr
                                                   For Each item In ExceptionInformationList
                                                       clipText += item
                                                   Next
                                                   System.Windows.Clipboard.SetText(clipText)
                                                   ShowCopied = True


                                               End Sub)

            End Get
        End Property
        Private _ShowCopied As Boolean
        Public Property ShowCopied As Boolean
            Get
                Return (_ShowCopied)
            End Get
            Set(value As Boolean)
                SetPropertyValue("ShowCopied", _ShowCopied, value)
            End Set
        End Property
        Public ReadOnly Property ShowDetailCommand As System.Windows.Input.ICommand

            Get
                ' Toggles through the ShowDetail setter, so the height, visibility and label
                ' update together.
                Return New Prilelia.Wpf.RelayCommand(Sub()

                                                   ShowDetail = Not ShowDetail

                                               End Sub)
            End Get
        End Property
        Public Property ShowDetail As Boolean
            Get
                Return _ShowDetail
            End Get
            Set(value As Boolean)
                ' The change is announced under the name "ShowDetailContent", not "ShowDetail", so
                ' the label refreshes. When the value is unchanged, the call returns without
                ' notifying.
                SetPropertyValue("ShowDetailContent", _ShowDetail, value)
                'control the size of the dialog relative to whether details are shown or not
                Dim baseHeight As Integer = 210
                ' The collapsed height is 210; with the detail shown it becomes 210 + 320 = 530.
                If _ShowDetail = True Then
                    UserControlHeight = baseHeight + 320
                Else
                    UserControlHeight = baseHeight
                End If
                ExceptionControlIsVisible = _ShowDetail

                ' Raised on every set, so a real change announces ShowDetailContent twice.
                OnPropertyChanged("ShowDetailContent")
            End Set
        End Property

        Private _exceptionControlIsVisible As Boolean
        Public Property ExceptionControlIsVisible As Boolean
            Get
                Return _exceptionControlIsVisible
            End Get
            Set(value As Boolean)
                SetPropertyValue("ExceptionControlIsVisible", _exceptionControlIsVisible, value)
            End Set
        End Property

        ''' <summary>
        ''' NaN until set; WPF treats a NaN Width or Height as automatic sizing.
        ''' </summary>
        Private _UserControlHeight As Double = Double.NaN


        Public Property UserControlHeight As Double
            Get
                Return _UserControlHeight

            End Get
            Set(value As Double)
                SetPropertyValue("UserControlHeight", _UserControlHeight, value)

            End Set
        End Property

        Private _UserControlWidth As Double = Double.NaN

        ''' <summary>
        ''' width of parent window.
        ''' </summary>
        Public Property UserControlWidth As Double
            Get
                Return _UserControlWidth
            End Get
            Set(value As Double)
                SetPropertyValue("UserControlWidth", _UserControlWidth, value)

            End Set
        End Property

        Private _IsExpanded As Boolean


        Public Property IsExpanded As Boolean
            Get
                Return _IsExpanded
            End Get
            Set(value As Boolean)
                SetPropertyValue("IsExpanded", _IsExpanded, value)
            End Set
        End Property

        Private _IsSelected As Boolean


        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                SetPropertyValue("IsSelected", _IsSelected, value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keeps its own DetailVisible flag, which raises no change notification. CanExecute always
    ''' returns True, and this class never raises CanExecuteChanged.
    ''' </summary>
    Friend Class ShowDetailCommand
        Implements System.Windows.Input.ICommand

        Public Property DetailVisible As Boolean
        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Sub New(initialState As Boolean)

            DetailVisible = initialState

        End Sub
        Public Sub Execute(parameter As Object) Implements ICommand.Execute

            DetailVisible = Not DetailVisible
        End Sub


        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function
    End Class

End Namespace
