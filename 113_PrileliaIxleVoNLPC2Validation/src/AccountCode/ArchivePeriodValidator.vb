' Checks that an account code's archive period, held as a string, is either blank or a whole
' number above zero.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace AccountCode
Public Class ArchivePeriodValidator
    Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

    Private _PropertiesValidated As New List(Of String)({"ArchivePeriod"})

    Protected Overrides Function InternalValidate(ByVal objectToValidate As AccountCodeDTO) As Boolean

        With objectToValidate
            ' Set before any check so a failure message can quote the rejected period text.
            MessageParameters = New List(Of String)(New String() {.ArchivePeriod})
            If Not String.IsNullOrWhiteSpace(.ArchivePeriod) Then
                Dim parsedValue As Integer
                If Integer.TryParse(.ArchivePeriod, parsedValue) Then
                    ' Parsed values of zero or below fail, for example "0" or "-3", while "12"
                    ' passes.
                    If parsedValue <= 0 Then
                        AddMessage("ArchivePeriodValidator.InvalidArchivePeriod")
                        Return False
                    End If

                Else
                    ' Text that Integer.TryParse rejects, such as "1.5" or "abc", fails with the
                    ' same message as a non-positive number.
                    AddMessage("ArchivePeriodValidator.InvalidArchivePeriod")
                    Return False
                End If
            End If

        End With

        Return True

    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return Me._PropertiesValidated
        End Get
    End Property

End Class
End Namespace
