' Base for financial documents that own a list of batches. The batch list type is a generic
' parameter that must be a financial batch list, a parent list and constructible without
' arguments. BatchList creates that list on first read and points it back at this object as
' parent. Children and the IFinancialBase.BatchList implementation both return that same instance.
' Reference and Description serve multi-company batch entry, alongside a DontSave flag and a date.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

Namespace Financial
    <DataContract(Namespace:="http://www.prilelia.example/IxleVo")>
    <KnownType(GetType(MainBusinessDTO))>
    Public Class FinancialBaseDTO(Of TBatchList As {IFinancialBatchList, IParentList, New})
        Inherits MainBusinessDTO
        Implements IFinancialBase

        <DataMember()>
        <DTOField("Batches", SpecialProperties.Children)>
        Public ReadOnly Property BatchList() As TBatchList
            Get
                ' Any first read creates the list and calls SetParent(Me), including a read
                ' through Children or the interface. A list that exists is returned as is.
                If _batchList Is Nothing Then
                    _batchList = New TBatchList
                    _batchList.SetParent(Me)
                End If
                Return _batchList
            End Get
        End Property
        Private _batchList As TBatchList


        Public Overloads Overrides Property Children() As IChildrenList
            Get
                Return Me.BatchList
            End Get
            Set(ByVal value As IChildrenList)
                Throw New NotImplementedException()
            End Set
        End Property

        Private ReadOnly Property IFinancialBase_BatchList() As IFinancialBatchList Implements IFinancialBase.BatchList
            Get
                Return Me.BatchList
            End Get
        End Property

        <DataMember()>
        Public Property DontSave() As Boolean Implements IFinancialBase.DontSave

        ''' <summary>
        ''' Used for multi company batch entry
        ''' </summary>
        <DataMember()>
        <DTOField("Reference for multi company", 10)>
        Public Property Reference() As String

        ''' <summary>
        ''' Used for multi company batch entry
        ''' </summary>
        <DataMember()>
        <DTOField("Description for batches", 50)>
        Public Property Description() As String

        <DataMember()>
        <DTOField("Date")>
        Public Property [Date]() As Date?
    End Class
End Namespace
