' Replaces the standard serializer behaviour of an operation so that every serializer it creates
' preserves object references and also knows the operation's own known types.
Imports System.ServiceModel.Description
Imports System.Runtime.Serialization
Imports System.Xml

Namespace Core
    ''' <summary>
    ''' Self-referencing DataContractSerializerOperationBehavior.
    ''' </summary>
    Public Class ReferencePreservingDataContractSerializerOperationBehavior
        Inherits DataContractSerializerOperationBehavior
        Private ReadOnly _operation As OperationDescription

        Public Sub New(operationDescription As OperationDescription)
            MyBase.New(operationDescription)
            _operation = operationDescription
        End Sub

        ''' <summary>
        ''' The known types given and the operation's: Mono gives a synchronous operation's serializer none.
        ''' </summary>
        Private Function KnownTypesOf(knownTypes As IList(Of Type)) As IList(Of Type)
            ' Union drops duplicates, so given A and B plus operation types B and C, the
            ' serializer gets A, B and C.
            Return knownTypes.Union(_operation.KnownTypes).ToList()
        End Function

        Public Overrides Function CreateSerializer(serializedType As Type, name As String, ns As String, knownTypes As IList(Of Type)) As XmlObjectSerializer
            Return CreateDataContractSerializer(serializedType, name, ns, KnownTypesOf(knownTypes))
        End Function

        Private Shared Function CreateDataContractSerializer(serializedType As Type, name As String, ns As String, knownTypes As IList(Of Type)) As XmlObjectSerializer
            ' The arguments allow up to Int32.MaxValue items in the object graph, keep extension
            ' data, preserve object references and use no surrogate. With references preserved,
            ' shared or cyclic objects are written once and then referenced instead of repeated.
            Return New DataContractSerializer(serializedType, name, ns, knownTypes, Int32.MaxValue, False, True, Nothing)
        End Function

        ''' <summary>
        ''' This overload uses the same serializer settings as the string-name overload, for callers
        ''' that pass dictionary strings.
        ''' </summary>
        Public Overrides Function CreateSerializer(serializedType As Type, name As XmlDictionaryString, ns As XmlDictionaryString, knownTypes As IList(Of Type)) As XmlObjectSerializer
            Return New DataContractSerializer(serializedType, name, ns, KnownTypesOf(knownTypes), Int32.MaxValue, False, True, Nothing)
        End Function
    End Class
End Namespace
