' Builds a validator group whose list holds just the one validator held in
' CustomersDTOPropertyValidator.
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server.Validation
Namespace Validation
    Public Class SingleItemValidatorGroup
        Inherits DTOValidatorGroup

#Region "Contructors"
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Set this before Validators is read, because the list takes the property's value at that
        ''' moment.
        ''' </summary>
        Public Property CustomersDTOPropertyValidator As IDTOValidator
#End Region

#Region "Protected Properties"
        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' A new list is made on each read; if the property is unset, the list holds one
                ' Nothing entry rather than being empty.
                Return New IDTOValidator() {CustomersDTOPropertyValidator}.ToList()
            End Get
        End Property

#End Region

    End Class
End Namespace
