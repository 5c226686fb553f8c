''' <summary>
''' Whether each optional project (DAnnnn) that changes the business rules is installed.
''' </summary>
Public Interface IProjectConfiguration
    ReadOnly Property DA0262 As Boolean
    ReadOnly Property DA0370 As Boolean
    ReadOnly Property DA0383 As Boolean
    ReadOnly Property DA0403 As Boolean
    ReadOnly Property DA0512 As Boolean
    ReadOnly Property DA0533 As Boolean
    ReadOnly Property DA0534 As Boolean
    ReadOnly Property DA0567 As Boolean
    ReadOnly Property DA0583 As Boolean
    ReadOnly Property DA0659 As Boolean
    ReadOnly Property DA0904 As Boolean
    ReadOnly Property DA1161 As Boolean
    ReadOnly Property DA1169 As Boolean
    ReadOnly Property DA1170 As Boolean
    ReadOnly Property DA1173 As Boolean
End Interface
