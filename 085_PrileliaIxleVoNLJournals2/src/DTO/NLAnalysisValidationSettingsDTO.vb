Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Data.GL

#Region "NL Analysis Validation settings DTO"

Namespace DTO

	''' <summary> The [#FOLDER WITH UNDER the "#OBJECT/ CLASS TO PROGRAM" folder] is the extension to DTO </summary>
	Public Class NLAnalysisValidationSettingsDTO

#Region " Properties "

		''' <summary> (PROPNOSQL) Use Header to perform AnalysisCodesValidation if Value=True</summary>
		Public Property ValidateHeader As Boolean

		''' <summary> (PROPNOSQL) Use Detail to perform AnalysisCodesValidation if Value=True</summary>
		Public Property ValidateDetail As Boolean

		''' <summary> (PROPNOSQL) During APIUpdate, carry over the AnalysisCodes from Header to Detail line</summary>
		''' <remarks>if Header has value, go by Header, otherwise, Detail line</remarks>
		Public Property CopyDetailFromHeader As Boolean

#End Region

	End Class

End Namespace

#End Region
