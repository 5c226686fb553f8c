' Holds one right-click context menu entry: the text shown, a tag, and the name of the method to
' run. The full constructor rejects Nothing for any of the three values. The parameterless one
' leaves them all Nothing, and CreateBrowseRtClickItem builds the browse-records entry.
Namespace Prilelia.Excelerator

    Public Class RightClickContextMenuItem

        Public Sub New(ByVal caption As String, ByVal tag As String, ByVal methodName As String)
            If caption Is Nothing Then
                Throw New System.ArgumentNullException("caption")
            End If
            If tag Is Nothing Then
                Throw New System.ArgumentNullException("tag")
            End If
            If methodName Is Nothing Then
                Throw New System.ArgumentNullException("methodName")
            End If
            Me.Caption = caption
            Me.Tag = tag
            Me.MethodName = methodName
        End Sub

        Public Sub New()
            '' this default constructor helps with serialization

            '' do nothing
        End Sub

        Public Property Caption() As String
        Public Property Tag() As String
        Public Property MethodName() As String

        ''' <summary>
        ''' Builds the entry through the parameterless constructor, so the null checks do not run;
        ''' the three values below are all set before it is returned.
        ''' </summary>
        Public Shared Function CreateBrowseRtClickItem() As RightClickContextMenuItem
            Dim item As New RightClickContextMenuItem()
            With item
                .Caption = "Brow&se Records"
                .MethodName = "BrowseRanges"
                .Tag = "BrowseRange"
            End With
            Return item
        End Function

    End Class

End Namespace
