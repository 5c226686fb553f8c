' Adds field definitions to an ArrayMetaData through chained extension overloads, and supplies a
' generic DTO comparer. Every shorter Add overload passes defaults into the five-argument one: an
' empty description, a length of 0 and SpecialProperties.None. The five-argument overload builds
' the field with MetaDataBuilder, stamps it with the array's level and appends it to
' MetaDataDefinition. It returns the field so the caller can adjust it further. DTOComparer(Of T)
' forwards to the base generic CompareDTO and adds context strings that name the new DTO's runtime
' type.
Imports Prilelia.API.Types
Imports Prilelia.API.Types.MetaData
Imports System.Security.Cryptography.X509Certificates
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base
Imports System.Reflection
Imports System.Linq.Expressions
Namespace MetaData
Public Module ArrayMetaDataExtention

    <System.Runtime.CompilerServices.Extension()>
    Public Function Add(Of T)(ByVal arrayMetaData As ArrayMetaData,
                              ByVal expression As Expression(Of Func(Of T, Object)),
                              ByVal description As String,
                              ByVal length As Integer,
                              ByVal specialProperty As SpecialProperties) As MetaDataField
        ' Length is passed as text, so 12 becomes "12", and overloads without a length send "0".
        Dim metaDataField As MetaDataField = MetaDataBuilder.CreateMetaDataField(Of T)(expression, description, CStr(length), specialProperty, False)
        ' Each field takes the array's transaction level at the time it is added. Changing Level
        ' afterwards does not update fields already added.
        metaDataField.TransactionLevel = arrayMetaData.Level
        arrayMetaData.MetaDataDefinition.Add(metaDataField)

        ' The same instance that was appended is returned, so changes the caller makes to it show
        ' up in MetaDataDefinition.
        Return metaDataField

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Add(Of T)(ByVal arrayMetaData As ArrayMetaData,
                              ByVal expression As Expression(Of Func(Of T, Object)),
                              ByVal description As String,
                              ByVal specialProperty As SpecialProperties) As MetaDataField

        ' Description-only form. Length 0 here means no length was given.
        Return Add(Of T)(arrayMetaData, expression, description, 0, specialProperty)

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Add(Of T)(ByVal arrayMetaData As ArrayMetaData,
                              ByVal expression As Expression(Of Func(Of T, Object)),
                              ByVal length As Integer,
                              ByVal specialProperty As SpecialProperties) As MetaDataField

        ' With no description, the field gets String.Empty.
        Return Add(Of T)(arrayMetaData, expression, String.Empty, length, specialProperty)

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Add(Of T)(ByVal arrayMetaData As ArrayMetaData,
                              ByVal expression As Expression(Of Func(Of T, Object)),
                              ByVal description As String,
                              ByVal length As Integer) As MetaDataField

        Return Add(Of T)(arrayMetaData, expression, description, length, SpecialProperties.None)

    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function Add(Of T)(ByVal arrayMetaData As ArrayMetaData,
                              ByVal expression As Expression(Of Func(Of T, Object)),
                              ByVal description As String) As MetaDataField

        Return Add(Of T)(arrayMetaData, expression, description, 0, SpecialProperties.None)

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Add(Of T)(ByVal arrayMetaData As ArrayMetaData,
                              ByVal expression As Expression(Of Func(Of T, Object))) As MetaDataField

        Return Add(Of T)(arrayMetaData, expression, String.Empty, 0, SpecialProperties.None)

    End Function

End Module

#Region "DTOComparer"

''' <summary>
''' Provides a generic way to compare DTOs (using Reflection) and ffrom these comparissons generate
''' an audit trail of the changes.
''' </summary>
''' <remarks></remarks>
Public Class DTOComparer(Of T)
    Inherits DTOComparer
    Implements IDTOComparer(Of T)

    ''' <summary>
    ''' dtoNew must not be Nothing, because its runtime type name is read. A derived instance
    ''' supplies the derived class name, not the name of T.
    ''' </summary>
    Public Overloads Function CompareDTO(dtoExisting As T, dtoNew As T) As DTOCompareResults Implements IDTOComparer(Of T).CompareDTO

        Return CompareDTO(Of T)(dtoExisting, dtoNew, New List(Of String) From {dtoNew.GetType().Name})

    End Function

    Public Overloads Function CompareDTO(dtoExisting As T, dtoNew As T, extraInfo As String) As DTOCompareResults Implements IDTOComparer(Of T).CompareDTO

        ' Context order is extraInfo first, then the type name. For example, extraInfo "Batch 7"
        ' with an OrderDTO gives {"Batch 7", "OrderDTO"}.
        Return CompareDTO(Of T)(dtoExisting, dtoNew, New List(Of String) From {extraInfo, dtoNew.GetType().Name})

    End Function


End Class

#End Region

End Namespace
