Namespace Forms
''' <summary>
''' The licence forms draw through the Excelerator's CustomDraw (Prilelia.Excelerator.Forms);
''' within this edition's namespace they reach it by this name.
''' </summary>
Public Class CustomDraw
    Inherits Prilelia.Excelerator.Forms.CustomDraw
End Class
End Namespace
