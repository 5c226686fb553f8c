Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Core
    ''' <summary>
    ''' Base of the IxleVo server APIs: the business API with the company's system keys and
    ''' installed projects, and the mapping of the messages its validators add.
    ''' </summary>
    Public MustInherit Class SEBusinessAPI
        Inherits Prilelia.API.Framework.BusinessAPI

        Public Property SageConfig As ISageConfiguration
        Public Property ProjectConfig As IProjectConfiguration

        ''' <summary>
        ''' Turns each message id in the list into its text through MessageMapper.
        ''' </summary>
        Protected Sub MapMessagesInList(errList As List(Of ErrorMessageDTO))
            For Each errorMessage In errList
                MessageMapper.MapErrorMessage(errorMessage)
            Next
        End Sub
    End Class
End Namespace
