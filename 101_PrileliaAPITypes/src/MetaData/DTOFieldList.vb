' Holds MetaDataField items keyed by each field's Key(), which is KeyRoot, a dot and Name. The
' indexer is replaced by one that throws a KeyNotFoundException naming the missing key.
Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Collections.ObjectModel

Namespace MetaData

    Public Class DTOFieldList
        Inherits KeyedCollection(Of String, MetaDataField)

        Protected Overloads Overrides Function GetKeyForItem(item As MetaDataField) As String
            Return item.Key
        End Function

        <System.Xml.Serialization.XmlIgnore()>
        Default Public Overloads ReadOnly Property Item(key As String) As MetaDataField
            Get
                ' Checked first so that the exception message carries the key that was asked for.
                If Me.Contains(key) = False Then
                    Throw New KeyNotFoundException(String.Format("Metadata name {0} not found on list", key))
                End If

                Return MyBase.Item(key)
            End Get
        End Property


    End Class

End Namespace
