' Print variant that marks itself as a report by setting its overridden IsReport flag to True in
' the constructor.
Namespace Prilelia.Excelerator.Sage200.Finance
	Public Class ReportPrint
		Inherits ItemPrint

		Public Sub New()
			IsReport = True
		End Sub

		Private _IsReport As Boolean
		Protected Overrides Property IsReport() As Boolean
			Get
				Return Me._IsReport
			End Get
			Set(ByVal value As Boolean)
				Me._IsReport = value
			End Set
		End Property
	End Class
End Namespace
