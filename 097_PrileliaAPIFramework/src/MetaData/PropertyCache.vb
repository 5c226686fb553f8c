' Looks up a PropertyInfo by type and name. It reads a type's public properties once into a
' dictionary keyed by name and reuses it on later calls. An unknown name returns Nothing, and two
' properties sharing a name, such as overloaded indexers, make ToDictionary throw.
Imports System.Collections.Generic
Imports System.Reflection

Namespace MetaData
    Public Class PropertyCache

#Region " Private member variables "
        Private _typePropInfo As New Dictionary(Of Type, Dictionary(Of String, PropertyInfo))
#End Region

#Region " Public methods "
        Public Function GetProperty(ByVal type As Type, ByVal propertyName As String) As PropertyInfo
            Dim props As Dictionary(Of String, PropertyInfo) = Nothing
            If Not _typePropInfo.TryGetValue(type, props) Then
                props = type.GetProperties().ToDictionary(Of String)(Function(propInf) propInf.Name)
                _typePropInfo.Add(type, props)
            End If

            Dim prop As PropertyInfo = Nothing
            props.TryGetValue(propertyName, prop)

            Return prop
        End Function
#End Region

    End Class
End Namespace
