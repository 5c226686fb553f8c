' Provides a key and description picker whose rows are built in code. GetData creates a fresh
' ValueList on every load and calls the subclass's AddValues to fill it. A chosen row writes its
' Key, not its description, to the current range, and multi-selection stays off.
Namespace Prilelia.Excelerator.[Shared].BrowseCore

    Public Class BrowseKeyValueDTO
        Public Property Key As String
        Public Property Description As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String, ByVal description As String)
            Me.Key = key
            Me.Description = description
        End Sub

    End Class

    Public MustInherit Class SimpleBrowseKeyValue
        Inherits SimpleBrowseBase(Of BrowseKeyValueDTO)

        ''' <summary>
        ''' GetData replaces this list before each AddValues call, so subclasses should only add to
        ''' it from there.
        ''' </summary>
        Protected ValueList As List(Of BrowseKeyValueDTO)

        Protected MustOverride Sub AddValues()

        Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As IList(Of BrowseKeyValueDTO)) As IList
            Return Nothing
        End Function

        Protected Overrides Function GetData() As IList(Of BrowseKeyValueDTO)
            ValueList = New List(Of BrowseKeyValueDTO)
            AddValues()
            Return ValueList
        End Function


        Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As BrowseKeyValueDTO)
            PutValue(lineIndex, CurrentRange, resultSet.Key)
        End Sub

        Protected Overrides Property IsMultiSelectionAllowed As Boolean = False


    End Class

End Namespace
