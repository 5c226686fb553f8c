Imports System.Collections.Generic
Imports Sage.Accounting.Reporting

Namespace Helper
    Public Class ReportHelper

        ''' <summary>
        ''' Print items from a collection
        ''' </summary>
        Public Function PrintItems(items As List(Of Object), useLayout As String, prepareCriteria As Action(Of Criteria, List(Of Object))) As Boolean
            ' A null or empty list returns True with no report and nothing to dispose.
            If items Is Nothing OrElse items.Count = 0 Then
                Return True
            End If

            If String.IsNullOrWhiteSpace(useLayout) Then
                Throw New ArgumentNullException(NameOf(useLayout))
            End If

            ' A leading "#" removes every "#" in the name, not just the first. For example, "#A#B"
            ' becomes "AB".
            If useLayout.StartsWith("#") Then useLayout = useLayout.Replace("#", String.Empty)

            Try
                Dim report As Sage.Accounting.Reporting.Report = Sage.Accounting.Application.ReportingService.CreateReport()
                Dim criteria As New Sage.Accounting.Reporting.Criteria()

                ' The callback builds the criteria while the items are still alive, because they
                ' are disposed in Finally.
                prepareCriteria(criteria, items)

                report.FileName = useLayout
                report.OutputMode = OutputModeEnum.Screen
                report.Criteria = criteria
                report.Run()

                Return True
            Finally
                ' Items are disposed and their slots set to Nothing even when the report throws,
                ' so the caller's list is unusable afterwards.
                If (items IsNot Nothing) Then
                    For i As Integer = 0 To items.Count - 1
                        'Dispose the object if does have the IDsiposable interface implemented
                        If TypeOf items(i) Is IDisposable Then
                            CType(items(i), IDisposable).Dispose()
                        End If
                        items(i) = Nothing
                    Next
                End If
            End Try
        End Function

        ''' <summary>
        '''  Method that creates a blank criteria for the report if the report require many mandatory criterias but we will just use one value
        ''' </summary>
        Public Sub AddBlankCriterion(criteria As Criteria, criteriaNames As List(Of String))
            ' Each criterion gets only a name and no values.
            criteriaNames.ForEach(Sub(x) criteria.Add(New Criterion() With {.Name = x}))
        End Sub
    End Class
End Namespace
