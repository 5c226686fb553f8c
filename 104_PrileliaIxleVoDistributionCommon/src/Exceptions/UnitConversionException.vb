' Unit conversion errors. UnitConvNotFound builds its message from both unit codes and also stores
' them in Data under fromUnit and toUnit.
Namespace Exceptions

  Public Class UnitConversionException : Inherits ApplicationException
    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub
  End Class

  Public Class UnitConvNotFound : Inherits UnitConversionException

    Public Sub New(ByVal fromUnit As String, ByVal toUnit As String)
      MyBase.New(String.Format("Unit conversion from {0} to {1} not found", fromUnit, toUnit))
      Me.Data.Add("fromUnit", fromUnit)
      Me.Data.Add("toUnit", toUnit)
    End Sub
  End Class

End Namespace
