' Copies enterprise range permissions onto the Excel metadata fields whose property full name is a
' key in the range list.
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.IP.Types

Namespace Core
	Public Module ExtendedMethod
		Public Sub MergeInIPMetadata(excelBasicMetaData As ExcelBasicMetaData, rangePermissionList As RangePermissionsList)
			For Each field As ExcelBasicMetaDataField In excelBasicMetaData.MetaDataFields
				If rangePermissionList.Contains(field.PropertyName.FullName()) Then
					Dim range As BusinessRanges = rangePermissionList(field.PropertyName.FullName())
					' A blank description or heading, or a DataLength of 0, keeps the field's
					' current value. IsMandatory is always copied, and IsReadonly can set ReadOnly
					' but never clears it.
					If Not String.IsNullOrWhiteSpace(range.Description) Then
						field.Description = range.Description
					End If
					If range.DataLength <> 0 Then
						field.Length = CInt(range.DataLength)
					End If
					field.IsMandatory = range.IsMandatory
					If range.IsReadonly Then
						field.SpecialProperties = Prilelia.Excelerator.Types.MetaData.ExcelSpecialProperties.[ReadOnly]
					End If
					If Not String.IsNullOrWhiteSpace(range.Heading) Then
						field.RangeHeading = range.Heading
					End If
				End If
			Next
		End Sub
	End Module
End Namespace
