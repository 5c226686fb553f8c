''' <summary>
''' Shared helpers for away-from-zero rounding and for mapping CLR property types onto metadata
''' property kinds. PropertyToDataType picks Enum for enums and for generics wrapping an enum.
''' Otherwise it unwraps a generic to its first type argument and passes the simple type name to
''' PropertyNameToDataType, which throws for names it does not map.
''' </summary>
Public Class Utils

    Public Shared Function NewRound(value As Double, decimalPlaces As Integer) As Double
        ' Midpoints round away from zero, so 2.5 with 0 places gives 3 and -2.5 gives -3, where
        ' default banker's rounding would give 2 and -2.
        Return Math.Round(value, decimalPlaces, MidpointRounding.AwayFromZero)
    End Function


    Public Shared Function PropertyToDataType(propType As Type) As MetaData.PropertyType

        ' Generic types map from their first type argument, so Nullable(Of Int32) maps to Integer.
        ' A nullable enum maps to Enum.
        If propType.IsGenericType AndAlso propType.GetGenericArguments(0).IsEnum Then
            Return MetaData.PropertyType.Enum
        ElseIf propType.IsGenericType Then
            ' Only the first generic argument is read, so a generic with several arguments is
            ' mapped by its first.
            Return PropertyNameToDataType(propType.GetGenericArguments(0).Name)
        ElseIf propType.IsEnum Then
            Return MetaData.PropertyType.Enum
        Else
            Return PropertyNameToDataType(propType.Name)
        End If

    End Function


    Public Shared Function PropertyNameToDataType(propTypeName As String) As MetaData.PropertyType

        ' Matches on the simple Name only, so a type with the same short name in another namespace
        ' matches as well.
        Select Case propTypeName
            Case GetType(System.String).Name
                Return Prilelia.API.Types.MetaData.PropertyType.String
            Case GetType(System.Double).Name
                Return Prilelia.API.Types.MetaData.PropertyType.Double
            Case GetType(System.DateTime).Name
                Return Prilelia.API.Types.MetaData.PropertyType.Date
            Case GetType(System.Int32).Name
                Return Prilelia.API.Types.MetaData.PropertyType.Integer
            Case GetType(System.Int16).Name
                Return Prilelia.API.Types.MetaData.PropertyType.Integer
            ' Integer repeats the Int32 case above, so only Long (Int64) reaches this branch, and
            ' it maps to Integer.
            Case GetType(Integer).Name, GetType(Long).Name
                Return Prilelia.API.Types.MetaData.PropertyType.Integer
            Case GetType(Boolean).Name
                Return Prilelia.API.Types.MetaData.PropertyType.Boolean
            Case GetType(Decimal).Name
                Return Prilelia.API.Types.MetaData.PropertyType.Decimal
            Case Else
                ' Any other name, such as Char or Single, raises ArgumentException.
                Throw New ArgumentException("Invalid type of property")
        End Select

    End Function

End Class
