' Modal dialog that lets the user pick a template for an application. The embedded control reports
' the choice through a callback, and the form stores it as a result object that callers read after
' the dialog closes.
Imports System.Collections.Generic
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Enterprise.Common.Controls

Namespace Forms

    Public Class OpenTemplateForm

        Private _result As OpenTemplateFormResult
        Private _templateDto As TemplateDTO

        ''' <summary>
        ''' The control is wired before ShowDialog so the callback is already in place during the
        ''' modal loop.
        ''' </summary>
        Public Sub ShowForm(applicationDetails As List(Of ApplicationDetail))
            ctlOpenTemplate.ApplicationDetails = applicationDetails
            ctlOpenTemplate.OkCallback = AddressOf OnOk
            Me.ShowDialog()
        End Sub

        Public ReadOnly Property Result() As OpenTemplateFormResult
            Get
                Return _result
            End Get
        End Property

        Public ReadOnly Property IsOk() As Boolean
            Get
                ' A result exists only once the OK callback has run, so closing the dialog any
                ' other way leaves it Nothing.
                Return _result IsNot Nothing
            End Get
        End Property

        Private Sub OnOk(applicationDetail As ApplicationDetail, templateDto As TemplateDTO)
            Try
                _result = New OpenTemplateFormResult
                _result.ApplicationDetail = applicationDetail
                _result.SelectedTemplate = templateDto
            Catch ex As Exception

                Throw
            End Try

        End Sub

        Private Sub OpenTemplateFormLoad(sender As Object, e As System.EventArgs) Handles Me.Load
            lblTitle.Text = "Open template"
        End Sub


    End Class

    Public Class OpenTemplateFormResult

        ''' <summary>
        ''' The Friend constructor keeps creation of results inside this assembly.
        ''' </summary>
        Friend Sub New()
        End Sub

        Public Property ApplicationDetail() As ApplicationDetail

        Public Property SelectedTemplate() As TemplateDTO

    End Class

End Namespace
