Imports System.Linq.Expressions
Namespace Prilelia.Excelerator.MetaData
  ''' <summary>
  ''' Builds a name for an item's property inside an array property: the constructor reads the array
  ''' member from a TArray lambda, and each FullName call joins it with an item lambda's member, the
  ''' index and TArray's type name.
  ''' </summary>
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1005:AvoidExcessiveParametersOnGenericTypes")>
  Public MustInherit Class ArrayPropertyName(Of TArray, TItem)

    Private _arrayName As String
    Public Function FullName(ByVal exprItem As Expression(Of Func(Of TItem, Object)),
                             ByVal arrayIndex As Integer) As String

      Dim bodyItem As Expression
      ' Only the lambda's body is examined; its parameter is not used.
      bodyItem = exprItem.Body
      Dim outp As New ArrayPropNameBuilder(arrayIndex, GetMemberName(bodyItem), GetType(TArray).Name, _arrayName)
      Return String.Format(outp.FullName)
    End Function
    Public Sub New(ByVal exprArray As Expression(Of Func(Of TArray, Object)))
      Dim bodyArray As Expression
      bodyArray = exprArray.Body
      _arrayName = GetMemberName(bodyArray)
    End Sub
  End Class
End Namespace
