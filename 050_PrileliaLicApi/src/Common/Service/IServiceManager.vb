Imports Prilelia.Lic.Api.Common.TaskManagement
Imports Prilelia.Lic.Api.NonEnterprise

Namespace Common.Service
''' <summary>
''' CheckIn is an ISingletonTask rather than a plain call, so it can be awaited or started in the
''' background.
''' </summary>
Public Interface IServiceManager
  Inherits LicType.ILicType

  ReadOnly Property CheckIn As ISingletonTask

  ''' <summary>
  ''' Registration for 2014 licence service (back end supporting 2014+2015+Pro)
  ''' </summary>
  ReadOnly Property Register As IRegister

  ReadOnly Property Unregister As IUnregister
End Interface

End Namespace
