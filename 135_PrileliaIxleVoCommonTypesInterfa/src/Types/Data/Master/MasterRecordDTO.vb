Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core

Namespace Global.Prilelia.IxleVo.Common.Types.Data.Master
    ''' <summary>
    ''' What a save did to a master record.
    ''' </summary>
    Public Enum DTOChange
        None
        Added
        Changed
    End Enum

    ''' <summary>
    ''' One master record (account, code, rate...) held in the items of a MasterRecordBaseDTO.
    ''' </summary>
    <DataContract(IsReference:=True)>
    Public MustInherit Class MasterRecordDTO
        Inherits SageBusinessDTO

        Private _changedFields As List(Of String)

        ''' <summary>
        ''' The record's key; subclasses return their key field.
        ''' </summary>
        Public Overridable ReadOnly Property Key As String
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ChangedFields As List(Of String)
            Get
                If _changedFields Is Nothing Then _changedFields = New List(Of String)
                Return _changedFields
            End Get
        End Property

        Public Property FieldsUpdated As Integer

        Public Property Action As RecordExistsAction

        ''' <summary>
        ''' The base DTO whose item list holds this record.
        ''' </summary>
        Public ReadOnly Property BaseDTO As Data.CompanyBusinessDTO
            Get
                If ParentList Is Nothing Then Return Nothing
                Return TryCast(ParentList.Parent, Data.CompanyBusinessDTO)
            End Get
        End Property

        ''' <summary>
        ''' Low contention on the base DTO saves each record in a transaction of its own.
        ''' </summary>
        Public ReadOnly Property DoLowContention As Boolean
            Get
                Dim base = TryCast(BaseDTO, IMasterRecordBase)
                Return base IsNot Nothing AndAlso base.LowContention
            End Get
        End Property

        ''' <summary>
        ''' A saved record was added when it was new, otherwise changed.
        ''' </summary>
        Public ReadOnly Property Change As DTOChange
            Get
                If Not IsSaved Then Return DTOChange.None
                Return If(IsNew, DTOChange.Added, DTOChange.Changed)
            End Get
        End Property
    End Class
End Namespace
