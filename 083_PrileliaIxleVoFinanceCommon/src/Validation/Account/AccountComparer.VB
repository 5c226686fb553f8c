Imports System.Reflection
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Framework.MetaData.Enums
Imports Prilelia.API.Types
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.DTO

Namespace Validation.Account
    Public Class AccountComparer
        Inherits DTOComparer

        Public Sub New(ignoreProperties As List(Of String))
            MyBase.New(ignoreProperties)
        End Sub
        Public Sub New(mergeData As Boolean, ignoreProperties As List(Of String))
            MyBase.New(mergeData, ignoreProperties)
        End Sub

        Public Sub New(mergeData As Boolean)
            MyBase.New(mergeData)
        End Sub

        Protected Overrides Sub ExtraNewArrayElement(newValue As IArrayElement, propInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            Dim contact = TryCast(newValue, ContactDTO)
            Dim blankRecord As Boolean = False
            If Not contact Is Nothing Then

                With contact
                    If .Name Is Nothing And .Position Is Nothing And .Telephone Is Nothing Then
                        blankRecord = True
                    End If
                End With
            End If
            If Not blankRecord Then
                Dim note = TryCast(newValue, NotesDTO)
                If Not note Is Nothing Then

                    With note
                        If .NoteText Is Nothing Then
                            blankRecord = True
                        End If
                    End With


                End If
            End If
            If Not blankRecord Then
                MyBase.ExtraNewArrayElement(newValue, propInf, tempObjStack, diffList)

            End If
        End Sub

        Protected Overrides Sub MergeValue(Of T)(propInf As PropertyInfo, dtoNew As T, existingValue As Object)
            If (propInf.Name <> "SingleNoteText") Then
                MyBase.MergeValue(propInf, dtoNew, existingValue)
            End If
        End Sub
    End Class
End Namespace
