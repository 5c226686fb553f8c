Imports System.ServiceModel.Description
Imports System.Runtime.Serialization
Imports System.Xml

Namespace Core
    ''' <summary>
    ''' Self-referencing DataContractSerializerOperationBehavior.
    ''' </summary>
    Public Class ReferencePreservingDataContractSerializerOperationBehavior
        Inherits DataContractSerializerOperationBehavior
        Public Sub New(operationDescription As OperationDescription)
            MyBase.New(operationDescription)
        End Sub

        ''' <summary>
        ''' Both overloads build the same serializer. It has no object-count limit, keeps extension
        ''' data and preserves object references. Shared and cyclic objects are then written once
        ''' with id/ref markers, so both ends must use reference-preserving serialization.
        ''' </summary>
        Public Overrides Function CreateSerializer(serializedType As Type, name As String, ns As String, knownTypes As IList(Of Type)) As XmlObjectSerializer
            Return CreateDataContractSerializer(serializedType, name, ns, knownTypes)
        End Function

        Private Shared Function CreateDataContractSerializer(serializedType As Type, name As String, ns As String, knownTypes As IList(Of Type)) As XmlObjectSerializer
            Return New DataContractSerializer(serializedType, name, ns, knownTypes, Int32.MaxValue, False, True, Nothing)
        End Function

        Public Overrides Function CreateSerializer(serializedType As Type, name As XmlDictionaryString, ns As XmlDictionaryString, knownTypes As IList(Of Type)) As XmlObjectSerializer
            Return New DataContractSerializer(serializedType, name, ns, knownTypes, Int32.MaxValue, False, True, Nothing)
        End Function
    End Class
End Namespace
