' Declares an abstract base class with no members, so it can only be used through derived classes.
Imports Prilelia.Sage200.Types.Securable
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.DTO.Base.Exceptions

Namespace Prilelia.Excelerator.Sage200.Standard.Core
Public MustInherit Class Sage200BusinessProxy

End Class
End Namespace
