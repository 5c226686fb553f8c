Imports AddinExpress.MSO
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Standard.Interfaces

''' <summary>
''' The loader of the IxleVo Standard edition: the modules of the Standard definition files, the
''' Standard edition's Settings, and a Connections button that enters the database connection of the company.
''' </summary>
Public Class StandardExceleratorLoader
    Inherits StandardExceleratorLoaderBase

    ''' <summary>
    ''' Kept so RibbonButtonHandler can tell this button from the base class's buttons by reference.
    ''' </summary>
    Private _connectionsRibbonButton As ADXRibbonButton
    ''' <summary>
    ''' The popup menu's Connections button, compared by reference in CommandButtonHandler.
    ''' </summary>
    Private _connectionsButton As ADXCommandBarButton

    ''' <summary>
    ''' Set from outside after construction; EnterConnection calls it, and if it is still Nothing
    ''' the resulting exception reaches AppExceptionHandler.
    ''' </summary>
    Public Property StandardExceleratorServicesProvider As IStandardExceleratorServicesProvider

    Public Sub New(paneProvider As IPaneProvider, assemblyLoader As IAssemblyLoader, exConfiguration As Prilelia.Excelerator.Types.Configuration.IExConfiguration,
                   moduleRibbonLoader As ModuleRibbonLoader, eventPublisher As Autofac.Events.IEventPublisher, moduleOrderProvider As IModuleOrderProvider)
        MyBase.New(paneProvider, assemblyLoader, exConfiguration, moduleRibbonLoader, eventPublisher, moduleOrderProvider)
    End Sub

    Protected Overrides ReadOnly Property TagPrefix As String
        Get
            Return "StandardExcelerator"
        End Get
    End Property

    Protected Overrides ReadOnly Property RibbonCaption As String
        Get
            Return "IxleVo Excelerator"
        End Get
    End Property

    Protected Overrides ReadOnly Property CommandBarPopupCaption As String
        Get
            Return RibbonCaption
        End Get
    End Property

    Protected Overrides Function ControlGroup() As String
        ' A format string whose {0} placeholder the base class fills in.
        Return "StandardGroup_{0}"
    End Function

    Protected Overrides ReadOnly Property HelpUrl As String
        Get
            Return "https://help.prilelia.example/articles/#!sage-v3-1000-excelerator-online-help-publication"
        End Get
    End Property

    Protected Overrides ReadOnly Property BrowseHelpPage As String
        Get
            Return "https://help.prilelia.example/articles/#!sage-v3-1000-excelerator-online-help-publication/browse"
        End Get
    End Property

    Protected Overrides Sub CreateMenuItems()
        ' The handler given here is the overridden RibbonButtonHandler, which picks out this
        ' button and passes every other control to the base.
        _connectionsRibbonButton = CreateRibbonButton("Connections", "Enter the database connection details", 9, False, AddressOf RibbonButtonHandler)
        MyBase.CreateMenuItems()
    End Sub

    Protected Overrides Sub AddPopupButtons()
        ' The popup entry calls EnterConnection through CommandButtonHandler.
        _connectionsButton = CreateButton(_adxExPopup, "Connections", "Connections", ADXMsoButtonStyle.adxMsoButtonCaption)
        MyBase.AddPopupButtons()
    End Sub

    Public Overrides Sub RibbonButtonHandler(sender As Object, control As IRibbonControl, pressed As Boolean)
        ' Compares by object identity, so only the exact button instance stored by CreateMenuItems
        ' opens the connection dialog.
        If sender Is _connectionsRibbonButton Then
            EnterConnection()
        Else
            MyBase.RibbonButtonHandler(sender, control, pressed)
        End If
    End Sub

    Public Overrides Sub CommandButtonHandler(sender As Object)
        ' The same identity test for the command-bar button created in AddPopupButtons.
        If sender Is _connectionsButton Then
            EnterConnection()
        Else
            MyBase.CommandButtonHandler(sender)
        End If
    End Sub

    ''' <summary>
    ''' Shared by the ribbon and the command-bar paths; any exception from the provider goes to
    ''' AppExceptionHandler instead of leaving the click handler.
    ''' </summary>
    Private Sub EnterConnection()
        Try
            StandardExceleratorServicesProvider.EnterConnection()
        Catch ex As Exception
            AppExceptionHandler(ex)
        End Try
    End Sub
End Class
