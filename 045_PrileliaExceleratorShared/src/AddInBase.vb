' Abstract COM-visible base class for add-in modules built on ADXAddinModule.
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO

Namespace Prilelia.Excelerator.Shared
    <ComVisible(True)> _
    Public MustInherit Class AddInBase
        Inherits ADXAddinModule
    End Class
End Namespace
