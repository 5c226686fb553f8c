' Option scopes User (0), Role (1), Company (2) and System (3), marked Serializable with fixed
' numeric values.
Imports System.Linq.Expressions

Imports Prilelia.API.Types.Q2O

Namespace Prilelia.Excelerator
<Serializable>
Public Enum OptionScopeEnum
    User = 0
    Role = 1
    Company = 2
    System = 3
End Enum
End Namespace
