' Converts a single-letter fixed-rate code to two flags and back. The setter splits the code into
' a transaction-to-base flag and a base-to-reporting flag, and the getter rebuilds the letter from
' those flags.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Data.GL

Public Class FixRateIndicator
	Implements IFixRateIndicator

	Property BaseReptFixRateInd As Boolean Implements IFixRateIndicator.BaseReptFixRateInd
	Property TransBaseFixRateInd As Boolean Implements IFixRateIndicator.TransBaseFixRateInd

	Public Property FixRateInd As String Implements IFixRateIndicator.FixRateInd
		Get
			' The four flag combinations map to N (neither), B (both), T (transaction-to-base
			' only) and R (base-to-reporting only).
			If Not BaseReptFixRateInd And Not TransBaseFixRateInd Then
				Return "N"
			End If
			If BaseReptFixRateInd And TransBaseFixRateInd Then
				Return "B"
			End If
			If Not BaseReptFixRateInd And TransBaseFixRateInd Then
				Return "T"
			End If
			Return "R"
		End Get
		Set(ByVal value As String)
			Select Case value
				Case "N"
					'None
					BaseReptFixRateInd = False
					TransBaseFixRateInd = False
				' "Y" is accepted as a synonym for "B", so reading the property back after setting
				' "Y" returns "B".
				Case "B", "Y"
					'Both
					BaseReptFixRateInd = True
					TransBaseFixRateInd = True
				' Any value other than N, B, Y, T or R matches no case and leaves both flags as
				' they were.
				Case "T"
					BaseReptFixRateInd = False
					TransBaseFixRateInd = True
				Case "R"
					BaseReptFixRateInd = True
					TransBaseFixRateInd = False
			End Select
		End Set
	End Property

End Class
