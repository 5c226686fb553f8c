Imports Prilelia.Sage200.Server.Types

Namespace Global.Prilelia.Sage200.Types

    ''' <summary>
    ''' Describes the custom (add-in) fields of Sage objects.
    ''' </summary>
    Public Interface ICustomFieldsProvider

        Function GetCustomFields(sageObject As Object, parentType As String) As CustomFields

        Function GetCustomFields(sageObject As Object) As CustomFields

        Function GetCustomFields(sageObjects As List(Of Object), parentType As String) As CustomFields

    End Interface
End Namespace
