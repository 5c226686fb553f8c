Imports Spring.Objects.Factory.Xml

Namespace Validation
	<NamespaceParser(Namespace:="http://www.prilelia.co.uk/schema/validation", _
	  SchemaLocation:="/Prilelia.API.Framework/SpringExtensions.xsd",
	  SchemaLocationAssemblyHint:=GetType(PrileliaValidationParser))> _
	Public Class PrileliaValidationParser
		Inherits NamespaceParserSupport

		Public Sub New()
		End Sub

		''' <summary>
		''' Maps the "prileliaGroup" element of this schema namespace to
		''' PrileliaValidationNamespaceParser.
		''' </summary>
		Public Overrides Sub Init()
			' Look in SpringExtensions schema for tags
			Me.RegisterObjectDefinitionParser("prileliaGroup", New PrileliaValidationNamespaceParser)
		End Sub

	End Class
End Namespace
