' Stand-in for the Office core interop (Microsoft.Office.Core): a document's custom properties,
' kept with the workbook and saved in its file.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core

    Public Enum MsoDocProperties
        msoPropertyTypeNumber = 1
        msoPropertyTypeBoolean = 2
        msoPropertyTypeDate = 3
        msoPropertyTypeString = 4
        msoPropertyTypeFloat = 5
    End Enum

    Partial Public Class DocumentProperties
        Implements IEnumerable

        Friend ReadOnly List As New List(Of DocumentProperty)

        ''' <summary>The property with this name or 1-based index. Assigning to it sets the
        ''' property's value; a missing name fails as in Office.</summary>
        <Dynamic>
        Default Public Property Item(Index As Object) As Object
            Get
                Return Find(Index)
            End Get
            Set(value As Object)
                Find(Index).Value = If(TypeOf value Is DocumentProperty, CType(value, DocumentProperty).Value, value)
            End Set
        End Property

        Private Function Find(index As Object) As DocumentProperty
            If TypeOf index Is String Then
                Dim found = List.FirstOrDefault(Function(p) String.Equals(p.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New COMException("Invalid procedure call or argument", &H80070057)
                Return found
            End If
            Return List(CInt(index) - 1)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Add(Name As String, LinkToContent As Boolean, Optional Type As Object = Nothing, Optional Value As Object = Nothing, Optional LinkSource As Object = Nothing) As DocumentProperty
            If List.Any(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New COMException("A property named " & Name & " already exists", &H80004005)
            End If
            ' Office requires Type and Value when LinkToContent is False; this stub falls back to
            ' a string property instead, and it ignores LinkSource, so a linked property never
            ' follows the linked content.
            Dim kind = If(Type Is Nothing, MsoDocProperties.msoPropertyTypeString, CType(Type, MsoDocProperties))
            Dim prop As New DocumentProperty(Me) With {.Name = Name, .Type = kind, .LinkToContent = LinkToContent}
            prop.Value = Value
            List.Add(prop)
            Return prop
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Partial Public Class DocumentProperty
        Private ReadOnly _owner As DocumentProperties
        Private _value As Object

        Friend Sub New(owner As DocumentProperties)
            _owner = owner
        End Sub

        Public Property Name As String
        Public Property Type As MsoDocProperties
        Public Property LinkToContent As Boolean

        ''' <summary>The value, kept in the property's type (a string property holds text).</summary>
        <Dynamic>
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                Select Case Type
                    Case MsoDocProperties.msoPropertyTypeBoolean : _value = CBool(value)
                    Case MsoDocProperties.msoPropertyTypeNumber : _value = CInt(value)
                    Case MsoDocProperties.msoPropertyTypeFloat : _value = CDbl(value)
                    Case MsoDocProperties.msoPropertyTypeDate : _value = CDate(value)
                    Case Else : _value = CStr(value)
                End Select
            End Set
        End Property

        Public Sub Delete()
            _owner.List.Remove(Me)
        End Sub
    End Class
End Namespace
