' Seven module kinds, each pinned to a fixed integer value.
Namespace Prilelia.Sage200.Finance.Server.Validation
  Public Enum ModuleType As Integer
    PL = 0
    SL = 1
    POP = 2
    SOP = 3
    NL = 4
    CBR = 5
    CBP = 6
  End Enum
End Namespace
