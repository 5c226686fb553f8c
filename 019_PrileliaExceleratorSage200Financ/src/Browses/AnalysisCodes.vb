' Loads the analysis codes for whichever numbered analysis field the current range belongs to, and
' titles the browse from the result.
Imports Prilelia.Sage200.Finance.Types
Imports System.Text.RegularExpressions
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.Excelerator.Shared.Forms
Namespace Prilelia.Excelerator.Sage200.Finance.Browses

	Public Class AnalysisCodes
		Inherits AnalysisCodesBaseBrowse

		Public Property TraderAPI As ITraderAPI

		Protected Overrides Function GetData() As IList(Of DTO.Base.CodeAndNameDTO)
			' The item source has to exist before its caption is set below.
			SetItemSource()
			Dim regex As Regex = New Regex("\d+")
			' The first run of digits in the property name picks the field, so a name ending in 3
			' asks for field 3; the name must contain digits for the conversion to Short.
			Dim myCodes As List(Of DTO.Base.CodeAndNameDTO) = TraderAPI.GetAnalysisCodes(CShort(regex.Match(CurrentRange.PropertyName.Name).Value))
			' The first returned code becomes the caption, and a Nothing or empty list falls back
			' to a fixed title.
			If myCodes IsNot Nothing AndAlso myCodes.Count > 0 Then
				ItemSource.Caption = myCodes(0).Code
			Else
				ItemSource.Caption = "Analysis Codes"
			End If
			Return myCodes
		End Function

	End Class
	
End Namespace
