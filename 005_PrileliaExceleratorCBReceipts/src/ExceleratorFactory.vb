''' <summary>
''' The cash book module's factory: its objects come from CBReceiptsExceleratorObjects.xml.
''' </summary>
Public Class ExceleratorFactory
    Inherits Prilelia.Excelerator.IxleVo.Standard.ExceleratorFactory

    Protected Overrides ReadOnly Property AssemblyPath As String
        Get
            Return "assembly://Prilelia.Excelerator.CBReceipts/Prilelia.Excelerator.CBReceipts/CBReceiptsExceleratorObjects.xml"
        End Get
    End Property
End Class
