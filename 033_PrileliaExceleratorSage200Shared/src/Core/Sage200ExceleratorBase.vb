Imports Prilelia.Excelerator.Core
Imports Prilelia.API.Types
Namespace Prilelia.Excelerator.Sage200.Shared.Core
''' <summary>
''' Abstract base that passes the business API to ExceleratorBase and adds a CustomFieldsLoader.
''' </summary>
Public MustInherit Class Sage200ExceleratorBase
    Inherits ExceleratorBase

    Public Property CustomFieldsLoader As ICustomFieldsLoader

    Public Sub New(ByVal businessAPI As Prilelia.API.Types.Interfaces.IBusinessAPI)
        MyBase.New(businessAPI)
    End Sub

    ''' <summary>
    ''' Passes the DTO, row index and parent type to CustomFieldsLoader, which must be assigned
    ''' first because the constructor never sets it.
    ''' </summary>
    Private Sub LoadExtraFields(ByVal dto As Object, ByVal rowIndex As Integer, ByVal parentType As String)
        CustomFieldsLoader.Load(dto, rowIndex, parentType)
    End Sub

End Class
End Namespace
