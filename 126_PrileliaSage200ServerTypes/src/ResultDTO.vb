' Records the outcome of saving or deleting one record and tallies a batch of outcomes.
' Description checks a set IsDelete before IsNew, while ResultList counts by the same flags on
' their own. So an item with IsDelete True is counted as deleted and also as either new or
' updated.
Imports Prilelia.API.Types.Exceptions
Imports Prilelia.DTO.Base.Attributes

<System.Runtime.Serialization.DataContractAttribute()> _
Public Class ResultDTO

    <System.Runtime.Serialization.DataMemberAttribute()>
    Public Property Reference As String
    <System.Runtime.Serialization.DataMemberAttribute()>
    Public Property Name As String
    <System.Runtime.Serialization.DataMemberAttribute()>
    Public Property IsNew As Boolean
    <System.Runtime.Serialization.DataMemberAttribute()>
    Public Property IsDelete As Nullable(Of Boolean)
    <System.Runtime.Serialization.DataMemberAttribute()>
    Public Property SourceId() As Object

    Public ReadOnly Property Description() As String
        Get
            ' Only a set IsDelete reaches this branch, and it takes priority over IsNew: for
            ' example, IsNew True with IsDelete False gives "Not deleted".
            If IsDelete.HasValue Then

                If IsDelete Then
                    Return "Deleted"
                Else
                    Return "Not deleted"
                End If

            End If

            If IsNew Then
                Return "New"
            End If

            Return "Updated"
        End Get
    End Property

End Class

<System.Runtime.Serialization.CollectionDataContractAttribute()> _
Public Class ResultList
    Inherits List(Of Types.ResultDTO)

    Public ReadOnly Property NoOfNewCustomers() As Integer
        Get
            Return Me.Where(Function(c) c.IsNew).Count
        End Get
    End Property

    Public ReadOnly Property NoOfUpdatedCustomers() As Integer
        Get
            ' This counts every item whose IsNew is False, including deleted ones.
            Return Me.Where(Function(c) Not c.IsNew).Count
        End Get
    End Property

    Public ReadOnly Property NoOfItemsDeleted() As Integer
        Get
            ' An unset IsDelete counts as not deleted here.
            Return Me.Where(Function(c) c.IsDelete.GetValueOrDefault(False)).Count
        End Get
    End Property

End Class
