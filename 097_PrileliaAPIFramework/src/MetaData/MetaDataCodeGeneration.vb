' Turns a MetaDataDefinition back into Visual Basic source that rebuilds it through
' MetaDataBuilder calls inside a With block. Transaction groups are written first, because the
' builder throws when a field's type has no group yet. Then come the main fields, each array field
' followed by its element fields, then complex properties and finally child-list properties. Each
' field becomes one .Add or .AddArray line whose trailing arguments depend on its length and
' flags.
Imports Prilelia.API.Types.MetaData
Imports System.Text

Namespace MetaData
    Public Module MetaDataCodeGeneration

        ''' <summary>
        ''' Shared call prefix: with Order and Total it gives "(Of Order)(Function(x) x.Total," and
        ''' callers append the remaining arguments and closing parenthesis.
        ''' </summary>
        Private OfFormat As String = "(Of {0})(Function(x) x.{1},"
        Private Add As String = ".Add" & OfFormat


        Private TransactionGroupFormat As String = ".AddGroups(Of {0})({1},""{2}"")"

        Private ArrayDeclaration As String = "Dim arrayList as ArrayMetaData"
        Private AddArrayFormat As String = "arrayList = .AddArray" & OfFormat & "{2})"

        Public Function GenerateCode(ByVal metaDataDefinition As MetaDataDefinition) As String
            Dim retVal As StringBuilder

            retVal = New StringBuilder

            retVal.AppendLine("With MetaDataBuilder")

            For Each grp As GroupMetaData In metaDataDefinition.TransactionGroups
                AddTransactionGroup(retVal, grp)
            Next

            ' The arrayList variable is declared once, before the first array field, since a
            ' second Dim in the same block would not compile.
            Dim arrayDeclarationNeeded As Boolean = False
            For Each field As MetaDataField In metaDataDefinition
                If field.PropertyType = PropertyType.ArrayProperty Then
                    If Not arrayDeclarationNeeded Then
                        retVal.AppendLine(ArrayDeclaration)
                        arrayDeclarationNeeded = True
                    End If

                    retVal.AppendLine("arrayList=" & GetArrayFormattedString(field))
                    ' Process array details
                    For Each arrayMetaDataField As MetaDataField In metaDataDefinition.ArrayMetaDataList(field.Key()).MetaDataDefinition
                        retVal.AppendLine("arrayList" & GetFormattedString(arrayMetaDataField, False))
                    Next
                Else
                    retVal.AppendLine(GetFormattedString(field, False))
                End If
            Next

            ' Generate complex properties
            For Each field As MetaDataField In metaDataDefinition.ComplexProperties
                retVal.AppendLine(GetFormattedString(field, False))
            Next

            ' Generate list properties
            For Each field As MetaDataField In metaDataDefinition.ListProperties
                ' True here adds SpecialProperties.ChildList to each line unless its PropertyType
                ' already chose Array or ComplexType.
                retVal.AppendLine(GetFormattedString(field, True))
            Next

            retVal.AppendLine("End With")

            Return retVal.ToString

        End Function

        Private Sub AddTransactionGroup(ByVal stringBuilder As StringBuilder, ByVal transactionGroup As GroupMetaData)

            stringBuilder.AppendLine(String.Format(TransactionGroupFormat, transactionGroup.DTOType.Name, transactionGroup.Level, transactionGroup.Description))

        End Sub


        Private Function GetArrayFormattedString(ByVal metaDataField As MetaDataField) As String
            ' Produces e.g. .AddArray(Of Order)(Function(x) x.Lines,5) for five elements; the type
            ' name is KeyRoot before its first dot.
            Return String.Format(".AddArray(Of {0})(Function(x) x.{1},{2}", metaDataField.KeyRoot.Split("."c)(0), PropertyNameToUse(metaDataField), metaDataField.ArrayLength) & ")"
        End Function

        Private Function GetFormattedString(ByVal metaDataField As MetaDataField, ByVal isChildList As Boolean) As String
            Dim retVal As String
            ' Quotes in the description are doubled to keep a valid literal, so He said "hi"
            ' becomes He said ""hi""; a missing description is written as an empty string.
            Dim numericFormat As String = String.Format(".Add(Of {0})(Function(x) x.{1},""{2}""", metaDataField.KeyRoot.Split("."c)(0), PropertyNameToUse(metaDataField), If(metaDataField.Description, String.Empty).Replace("""", """"""))
            If metaDataField.PropertyType = PropertyType.NumbericArrayProperty Then
                Dim arrayLenght As String
                ' Length is written once when both lengths match, fitting the AddArray(x, size)
                ' overload; ArrayLength 5 and DataLength 8 give "5,8".
                If metaDataField.DataLength <> metaDataField.ArrayLength Then
                    arrayLenght = metaDataField.ArrayLength & "," & metaDataField.DataLength
                Else
                    arrayLenght = metaDataField.ArrayLength
                End If
                retVal = String.Format(AddArrayFormat, metaDataField.KeyRoot.Split("."c)(0), PropertyNameToUse(metaDataField), arrayLenght)
            ElseIf metaDataField.IsCompanyProperty Then
                ' Company properties keep only their data length and set IsCompanyProperty on the
                ' returned field; other flags are not written.
                retVal = String.Format("{0},{1}).IsCompanyProperty = True", numericFormat, metaDataField.DataLength)
            Else
                ' Flags are joined with Or, e.g. a mandatory read-only field gives
                ' SpecialProperties.MandatoryData Or SpecialProperties.IsReadOnly.
                Dim specialProperty As String = Nothing
                If metaDataField.IsMandatory Then
                    specialProperty = "SpecialProperties.MandatoryData"
                End If

                If metaDataField.IsReadonly Then
                    If String.IsNullOrWhiteSpace(specialProperty) Then
                        specialProperty = "SpecialProperties.IsReadOnly"
                    Else
                        specialProperty &= " Or SpecialProperties.IsReadOnly"
                    End If
                End If


                If metaDataField.PropertyType = PropertyType.ArrayProperty Then
                    If String.IsNullOrWhiteSpace(specialProperty) Then
                        specialProperty = "SpecialProperties.Array"
                    Else
                        specialProperty &= " Or SpecialProperties.Array"
                    End If
                ElseIf metaDataField.PropertyType = PropertyType.ComplexProperty Then
                    If String.IsNullOrWhiteSpace(specialProperty) Then
                        specialProperty = "SpecialProperties.ComplexType"
                    Else
                        specialProperty &= " Or SpecialProperties.ComplexType"
                    End If
                ElseIf isChildList Then
                    If String.IsNullOrWhiteSpace(specialProperty) Then
                        specialProperty = "SpecialProperties.ChildList"
                    Else
                        specialProperty &= " Or SpecialProperties.ChildList"
                    End If
                End If


                ' Arguments are written only when present, matching the Add overloads: length 10
                ' with flags gives ...,10,flags), while length 0 without flags just closes the
                ' call.
                If metaDataField.DataLength > 0 AndAlso Not String.IsNullOrWhiteSpace(specialProperty) Then
                    retVal = String.Format("{0},{1},{2})", numericFormat, metaDataField.DataLength, specialProperty)
                ElseIf metaDataField.DataLength > 0 Then
                    retVal = String.Format("{0},{1})", numericFormat, metaDataField.DataLength)
                ElseIf Not String.IsNullOrWhiteSpace(specialProperty) Then
                    retVal = String.Format("{0},{1})", numericFormat, specialProperty)
                Else
                    retVal = numericFormat & ")"
                End If
            End If

            Return retVal
        End Function

        Private Function PropertyNameToUse(ByVal metaDataField As MetaDataField) As String
            Dim retVal As String


            ' A key of more than two dot-separated parts keeps all but the first, so
            ' "Order.Address.Street" gives "Address.Street" for the lambda; shorter keys use the
            ' field's Name.
            Dim tokens As String() = metaDataField.Key.Split("."c)
            If tokens.Length > 2 Then
                retVal = String.Join(".", tokens, 1, tokens.Length - 1)
            Else
                retVal = metaDataField.Name
            End If

            Return retVal
        End Function


    End Module

End Namespace
