' Stand-in for the Excel object model (Microsoft.Office.Interop.Excel): the enumerations the
' add-ins use, with Excel's values.
Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Excel's Constants enumeration holds many more members than these four.
    ''' </summary>
    Public Enum Constants
        xlNone = -4142
        xlLeft = -4131
        xlRight = -4152
        xlCenter = -4108
    End Enum

    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignLeft = -4131
        xlHAlignRight = -4152
        xlHAlignCenter = -4108
    End Enum

    ''' <summary>
    ''' Excel's XlBordersIndex also has xlDiagonalDown (5) and xlDiagonalUp (6), which are missing
    ''' here.
    ''' </summary>
    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
        xlDash = -4115
        xlDot = -4118
        xlDouble = -4119
        xlLineStyleNone = -4142
    End Enum

    ''' <summary>
    ''' Excel defines further condition types, such as xlColorScale; only these two exist here.
    ''' </summary>
    Public Enum XlFormatConditionType
        xlCellValue = 1
        xlExpression = 2
    End Enum

    Public Enum XlFormatConditionOperator
        xlBetween = 1
        xlNotBetween = 2
        xlEqual = 3
        xlNotEqual = 4
        xlGreater = 5
        xlLess = 6
        xlGreaterEqual = 7
        xlLessEqual = 8
    End Enum

    Public Enum XlDVType
        xlValidateInputOnly = 0
        xlValidateWholeNumber = 1
        xlValidateDecimal = 2
        xlValidateList = 3
        xlValidateDate = 4
        xlValidateTime = 5
        xlValidateTextLength = 6
        xlValidateCustom = 7
    End Enum

    Public Enum XlDVAlertStyle
        xlValidAlertStop = 1
        xlValidAlertWarning = 2
        xlValidAlertInformation = 3
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
        xlR1C1 = -4150
    End Enum

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
        xlShared = 2
        xlExclusive = 3
    End Enum

    Public Enum XlSaveConflictResolution
        xlUserResolution = 1
        xlLocalSessionChanges = 2
        xlOtherSessionChanges = 3
    End Enum

    Public Enum XlApplicationInternational
        xlDecimalSeparator = 3
        xlThousandsSeparator = 4
        xlListSeparator = 5
        xlDateOrder = 32
    End Enum

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
        xlCalculationSemiautomatic = 2
    End Enum

    Public Enum XlFixedFormatType
        xlTypePDF = 0
        xlTypeXPS = 1
    End Enum

    Public Enum XlFixedFormatQuality
        xlQualityStandard = 0
        xlQualityMinimum = 1
    End Enum
End Namespace
