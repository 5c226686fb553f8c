' Maps each string key to two lists of parameters, update values and keys, both starting empty.
Imports Prilelia.DTO.Base


Namespace Data

	Public Class MasterTablesUpdateResults
		Inherits Dictionary(Of String, DBKeysParamsAndValues)


	End Class

	Public Class DBKeysParamsAndValues

		Public Property UpdateParams As New List(Of DBParamAndValueDTO)

		Public Property DBKeys As New List(Of DBParamAndValueDTO)

	End Class


End Namespace
