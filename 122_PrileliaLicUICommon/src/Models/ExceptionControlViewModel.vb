' Turns an exception into a tree of OurException nodes, one per exception level, each holding an
' ExceptionProperty for every public property with a non-null value, found by reflection.
' BuildTreeLayer recurses through InnerException. Each call also adds the exception's type name,
' framed by line breaks, to ExceptionInformationList. The constructor creates that list before the
' first BuildTreeLayer call, which needs it, and stores the heading through SetPropertyValue.
Namespace Models
    Public Class ExceptionControlViewModel
        Inherits BaseViewModel

        Private Class TreeViewStringSet
            Public Property Header As String
            Public Property Content As String
            Public Overrides Function ToString() As String
                Return Content
            End Function
        End Class


        Private _exceptionDescription As String
        Private _errorHeading As Object
        Public Sub New(e As Exception, userExceptionMessage As String)
            _ExceptionInformationList = New List(Of String)
            Me.ErrorHeading = userExceptionMessage
            Dim ex As OurException = New OurException With {.Text = "Exception"}
            BuildTreeLayer(e, ex)

        End Sub

        Public Property ErrorHeading As String
            Get
                Return _errorHeading
            End Get
            Set(value As String)
                SetPropertyValue("ErrorHeading", _errorHeading, value)
            End Set
        End Property

        Public Property ExceptionDescription As String
            Get
                Return _exceptionDescription
            End Get
            Set(value As String)
                SetPropertyValue("ExceptionDescription", _exceptionDescription, value)
            End Set
        End Property
        Private Sub BuildTreeLayer(e As Exception, parent As OurException)
            ' The type name is framed by two LF-then-CR pairs on each side.
            Dim exceptionInfoString As String = vbLf + vbCr + vbLf + vbCr + e.GetType.ToString + vbLf + vbCr + vbLf + vbCr
            ' Every layer overwrites its node's text with "Header", including the root node the
            ' constructor labelled "Exception".
            parent.Text = "Header"
            Dim exceptionProperties() As Reflection.PropertyInfo = e.GetType.GetProperties
            Dim currentParent As OurException = parent
            For Each item In exceptionProperties
                Dim propertyNode As ExceptionProperty

                ' A property whose value is Nothing gets no node, so an exception without an inner
                ' exception causes no recursion.
                If item.GetValue(e) Is Nothing = False Then
                    'check whether it's the inner exception, if it is, we need to recurse
                    If item.Name = "InnerException" Then
                        propertyNode = New ExceptionProperty
                        propertyNode.Text = item.Name
                        ' The InnerException node is not added to the property list. The nested
                        ' layer goes into the child node that currentParent.InnerException creates
                        ' on first read.
                        BuildTreeLayer(e.InnerException, currentParent.InnerException)
                    Else
                        propertyNode = New ExceptionProperty With {.Text = item.Name}
                        currentParent.ExceptionProperties.Add(propertyNode)
                    End If


                End If

            Next
            ' The recursion runs inside the loop, so inner exceptions are listed first. An
            ' exception wrapping one inner exception leaves the inner type name at index 0 and the
            ' outer one at index 1.
            ExceptionInformationList.Add(exceptionInfoString)

        End Sub
        Public Property ExceptionInformationList As List(Of String)
    End Class


    Public Class OurException


        Public Property Text As String


        Public Property Type As String


        ''' <summary>
        ''' Standard properties table.
        ''' </summary>
        Private _exceptionProperties As Collections.ObjectModel.ObservableCollection(Of ExceptionProperty)
        ''' <summary>
        ''' Created on first read, so callers can add to it without checking for Nothing.
        ''' </summary>
        Public ReadOnly Property ExceptionProperties As Collections.ObjectModel.ObservableCollection(Of ExceptionProperty)
            Get
                If _exceptionProperties Is Nothing Then
                    _exceptionProperties = New Collections.ObjectModel.ObservableCollection(Of ExceptionProperty)
                End If
                Return _exceptionProperties
            End Get
        End Property
        ''' <summary>
        ''' nested inner exceptions.
        ''' </summary>
        Private _innerException As OurException
        ''' <summary>
        ''' Reading this always yields a node and creates an empty child if none exists, so a read
        ''' never returns Nothing, even for the innermost exception.
        ''' </summary>
        Public ReadOnly Property InnerException As OurException
            Get
                If _innerException Is Nothing Then
                    _innerException = New OurException
                End If
                Return _innerException
            End Get
        End Property
    End Class
    Public Class ExceptionProperty


        Public Property Text As String


        Public Property Type As String

    End Class

End Namespace
