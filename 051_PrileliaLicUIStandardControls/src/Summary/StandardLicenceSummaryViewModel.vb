Imports Prilelia.Lic.UI.Common.Models
Imports Prilelia.Lic.UI.Standard.Types
Imports Prilelia.Licence.Online.Types

Namespace Summary
''' <summary>
''' The licence summary screen's state: each installed product's licence summary once the
''' running check-in has ended, or why none could be read.
''' </summary>
Public Class StandardLicenceSummaryViewModel
    Inherits BaseViewModel

    Private ReadOnly _model As ISummaryModel
    Private _summaries As List(Of LicenceSummary)
    Private _message As String

    Public Sub New(model As ISummaryModel)
        _model = model
    End Sub

    Public Property Summaries As List(Of LicenceSummary)
        Get
            Return _summaries
        End Get
        Set(value As List(Of LicenceSummary))
            SetPropertyValue(NameOf(Summaries), _summaries, value)
        End Set
    End Property

    Public Property Message As String
        Get
            Return _message
        End Get
        Set(value As String)
            SetPropertyValue(NameOf(Message), _message, value)
        End Set
    End Property

    ''' <summary>
    ''' Waits for the check-in in progress, whose failure leaves the stored licence as it was,
    ''' then reads the summaries again.
    ''' </summary>
    Public Async Function Reset() As Task
        Message = Nothing
        Try
            Await _model.ExistingCheckInTask
        Catch ex As Exception
            Message = ex.Message
        End Try
        Summaries = _model.GetSummaries()
    End Function
End Class
End Namespace
