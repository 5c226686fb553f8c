#Region "Add-in Express automatic code"

Partial Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Protected components As System.ComponentModel.IContainer

    Protected Function CreateProductContainerObject() As Castle.Windsor.IWindsorContainer
        Return GetExternalContainer(My.Settings.ContainerAssembly, My.Settings.ContainerType)
    End Function

    ''' <summary>
    ''' Required method for Add-in Express - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        If components Is Nothing Then components = New System.ComponentModel.Container()
        Return components
    End Function


    ''' <summary>
    ''' Required method for Add-in Express - do not modify
    ''' the contents of this method with the code editor.
    ''' 
    ''' Also, make sure your host's class ID (GUID) is specified
    ''' by the Guid attribute of this module and you do not
    ''' hard code another class ID somewhere in your code!
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXRegister(t)
    End Sub
    ''' <summary>
    ''' Required method for Add-in Express - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXUnregister(t)
    End Sub
    ''' <summary>
    ''' Required method for Add-in Express - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub

End Class

#End Region
