' Adds no members, so account master records are checked exactly as the inherited
' DTOPropertyValidator checks them.
Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace Validation.Account
    Public Class AccountPropertyLengthValidator(Of T As {MasterRecordDTO}) : Inherits DTOPropertyValidator(Of T)
    End Class
End Namespace
