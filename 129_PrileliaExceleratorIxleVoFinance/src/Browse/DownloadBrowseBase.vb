Imports Prilelia.Excelerator.Shared

Namespace Browse

    ''' <summary>
    ''' Base for download browses: shows a titled download form and keeps the clear option the user
    ''' picked.
    ''' </summary>
    Public MustInherit Class DownloadBrowseBase(Of T)
        Inherits Excelerator.Shared.BrowseCore.SimpleBrowseBase(Of T)

        ' Form Factory for Download automatic selection
        Private _DownloadFormFactory As Interfaces.IBrowseFormFactory
        Public Property DownloadFormFactory() As Interfaces.IBrowseFormFactory
            Get
                Return _DownloadFormFactory
            End Get
            Set(ByVal value As Interfaces.IBrowseFormFactory)
                _DownloadFormFactory = value
            End Set
        End Property

        ' The download clear options
        Protected _downloadClearOption As DownloadClearOption
        ''' <summary>
        ''' Holds the type's default value until InternalCopyResults runs, as nothing else in this
        ''' class assigns the field.
        ''' </summary>
        Public ReadOnly Property DownloadClearOption() As DownloadClearOption
            Get
                Return _downloadClearOption
            End Get
        End Property

        ' Title
        Private _Title As String
        Public Property Title() As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = value
            End Set
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Protected Sub New()
        End Sub

#Region "Implementation"

        Public MustOverride Function CodeList() As List(Of String)

        Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, resultSet As T)
            ' Do nothing
        End Sub

        ''' <summary>
        ''' A new DownloadFormFactory replaces BrowseFormFactory on every call, so a download form
        ''' is shown whatever factory was set before.
        ''' </summary>
        Public Overrides Sub DisplayBrowse()

            ' Set the Current form factory so next the getresults happen on the right form
            MyBase.BrowseFormFactory = New DownloadFormFactory

            ' Call the base method
            MyBase.DisplayBrowse()

            ' Finally set the Title
            MyBase.BrowseForm.Title = Title

        End Sub


        ''' <summary>
        ''' Returns Nothing for every value.
        ''' </summary>
        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of T)) As IList
            ' Do nothing
            Return Nothing
        End Function

        ''' <summary>
        ''' The cast holds only while BrowseForm was built by DownloadFormFactory, as DisplayBrowse
        ''' arranges; any other form type throws InvalidCastException here.
        ''' </summary>
        Protected Overrides Sub InternalCopyResults()

            ' Call the base method
            MyBase.InternalCopyResults()

            ' Now set the DownloadClearOption result into the download form result
            _downloadClearOption = DirectCast(MyBase.BrowseForm, DownloadForm).DownloadClearOption

        End Sub

#End Region

    End Class


    Public Class DownloadFormFactory
        Implements Interfaces.IBrowseFormFactory
#Region "Implementation of IBrowseFormFactory"

        Function CreateBrowseForm() As Interfaces.IBrowseForm Implements Interfaces.IBrowseFormFactory.CreateBrowseForm
            Return New DownloadForm
        End Function

#End Region
    End Class

End Namespace
