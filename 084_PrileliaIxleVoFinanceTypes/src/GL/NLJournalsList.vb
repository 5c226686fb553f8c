Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Core

Namespace GL

    ''' <summary>
    ''' Collection of journals, serialized as a collection data contract.
    ''' </summary>
    <CollectionDataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class NLJournalsList
        Inherits Prilelia.DTO.Base.Core.BusinessListBase(Of NLJournalDTO)

        ''' <summary>
        ''' Create a new instance using the specified parent object.
        ''' </summary>
        ''' <param name="parent">Parent object for this list.</param>
        Public Sub New(parent As NLJournalBaseDTO)
            ' Records the owning NLJournalBaseDTO as this list's parent.
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' This form leaves the list without a parent.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class
End Namespace
