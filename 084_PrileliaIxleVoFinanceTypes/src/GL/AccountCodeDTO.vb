' Completes the GL account code DTO by adding a nullable create flag and extending CopyFrom to
' carry it.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

Namespace GL
<Serializable()> _
<DataContract(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class AccountCodeDTO
    Inherits AccountCodeCommonDTO

    <DataMember()> _
    <DTOField("Create Flag", 1)> _
    Public Property AllowCreate As Boolean?


    Public Overloads Sub CopyFrom(ByRef accountCodeDTO As AccountCodeDTO)
        ' The cast picks the AccountCodeCommonDTO overload and, because it is an expression, hands
        ' the ByRef parameter a temporary rather than the caller's variable.
        MyBase.CopyFrom(CType(accountCodeDTO, AccountCodeCommonDTO))
        With accountCodeDTO
            Me.AllowCreate = .AllowCreate
        End With
    End Sub

End Class
End Namespace
