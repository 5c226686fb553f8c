Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core

Namespace GL

    ''' <summary>
    ''' Child list of PostingCodeBaseDTO.
    ''' </summary>
    <CollectionDataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class PostingCodeList
        Inherits BusinessListBase(Of PostingCodeDTO)

        ''' <summary>
        ''' Create a new instance using the specified parent object.
        ''' </summary>
        ''' <param name="parent">Parent object for this list.</param>
        Public Sub New(parent As PostingCodeBaseDTO)
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Wraps the given items and records the parent.
        ''' </summary>
        Public Sub New(list As IList(Of PostingCodeDTO), parent As PostingCodeBaseDTO)
            MyBase.New(list)
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Wraps the given items without a parent; PostingCodeBaseDTO.SetItems uses this form.
        ''' </summary>
        Public Sub New(list As IList(Of PostingCodeDTO))
            MyBase.New(list)
        End Sub

        Public Sub New()
        End Sub

    End Class

End Namespace
