Namespace MetaData

    '****************************************************************************************************
    ' Class:		 SubListTypeException
    ' Description: Exception to handle situations that sublist attribute is not applied to ICollection
    '
    '****************************************************************************************************
    Public Class SubListTypeException
        Inherits SystemException

        ''' <summary>
        ''' Raised when a SubList property is not a generic type whose definition implements
        ''' ICollection.
        ''' </summary>
        Sub New(ByVal propName As String)
            MyBase.New(String.Format("Invalid type used for SubList:{0} Type should implement ICollection", propName))
        End Sub
    End Class

End Namespace
