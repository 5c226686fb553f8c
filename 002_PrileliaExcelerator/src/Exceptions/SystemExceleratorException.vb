' SystemExceleratorException derives from ExceleratorException and repeats its five constructor
' shapes and message formats. Three specific exceptions are declared alongside it.
' ExceleratorDataExceedsRangeSizeException derives directly from ExceleratorException, so a catch
' on SystemExceleratorException does not see it, while the other two do.
Imports Prilelia.Excelerator.MetaData
Namespace Prilelia.Excelerator.Exceptions
    Public Class AccessBeyondEndOfRangeException
        Inherits SystemExceleratorException
        Public Sub New(ByVal rangeName As String, ByVal idx As Integer, ByVal rngSize As Integer)
            MyBase.New(String.Format("Attempt to access row beyond the end of range:{0} at index {1} for range size {2}", rangeName, idx, rngSize))
        End Sub
    End Class
    Public Class ExceleratorDataExceedsRangeSizeException
        Inherits ExceleratorException
        Public Sub New(ByVal linesOfData As Integer, ByVal sizeofRanges As Integer)
            MyBase.New(String.Format("Number of lines of data {0} exceeds the size of the detail ranges {1}", linesOfData, sizeofRanges))
        End Sub
    End Class
    Public Class ErrorGettingValueExException
        Inherits SystemExceleratorException
        Public Sub New(ByVal rangeName As String, ByVal ex As Exception)
            ' Uses the (message, ex, range) constructor, so the inner exception is kept and the
            ' range name appears in both the message and Data("range").
            MyBase.New(String.Format("Error getting value for range {0}", rangeName), ex, rangeName)
        End Sub
    End Class

    Public Class SystemExceleratorException
        Inherits ExceleratorException
        Public Sub New(ByVal message As String)
            MyBase.new(message)
        End Sub
        Public Sub New(ByVal message As String, ByVal range As String)
            MyBase.new(String.Format("{0} - {1}", message, range))
            MyBase.Data.Add("range", range)
        End Sub
        Public Sub New(ByVal message As String, ByVal ex As Exception)
            MyBase.New(message, ex)
        End Sub
        Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal Range As String)
            ' Reaches ExceleratorException(message, ex) through the two-argument overload, then
            ' records the range only in Data, not in the text.
            Me.New(message, ex)
            MyBase.Data.Add("range", Range)
        End Sub
        Public Sub New(ByVal message As String, ByVal range As String, ByVal index As Integer)
            MyBase.New(String.Format("{0} - range '{1}' at line:{2}", message, range, index))
            MyBase.Data.Add("range", range)
        End Sub
    End Class
End Namespace
