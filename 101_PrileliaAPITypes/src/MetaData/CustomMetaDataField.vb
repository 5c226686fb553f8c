Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Collections.Generic
Imports System.Runtime.Serialization

Namespace MetaData

    ''' <summary>
    ''' Represent IDviewer property to show list of custom properties for a metadata override type
    ''' Primarily used because its structure could remain fixed even though the things it holds number of 
    ''' Key for this simply key root plus name
    ''' KeyRoot = type name (dtoname so no override) + primary key (of that type)
    ''' Name=proeprty name
    ''' </summary>
    <Serializable()>
    <DataContract([Namespace]:="http://www.contracts.example")>
    Public Class CustomMetaDataField
        Inherits MetaDataField

        Public Shared Function Create(Of T)(fieldName As String) As Object

            ' KeyRoot takes the short type name, without namespace, so types with the same name in
            ' different namespaces share a KeyRoot.
            Dim retval As CustomMetaDataField = New CustomMetaDataField With {.KeyRoot = GetType(T).Name, .Name = fieldName}


            ' The result is typed Object, so callers cast it back to CustomMetaDataField.
            Return retval
        End Function

    End Class
End Namespace
