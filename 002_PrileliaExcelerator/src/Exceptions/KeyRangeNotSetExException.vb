' Signals that the KeyRange property is unset, using a fixed message passed to
' SystemExceleratorException.
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.Exceptions

    Public Class KeyRangeNotSetExException
        Inherits SystemExceleratorException

        Public Sub New()
            MyBase.New("KeyRange property is not set")
        End Sub

    End Class


End Namespace
