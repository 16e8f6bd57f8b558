Namespace ManagerProcedureForms
	Partial Public Class MainController

		''' <summary>
		''' Matches the procedure row of one procedure id (IsProcedureOfType).
		''' </summary>
		Friend NotInheritable Class ProcedureIdFilter
			Public _procedureId As Guid

			Public Function MatchesProcedure(row As OBVEVO.Data.ProcedureDS.ProcedureRow) As Boolean
				Return row.procedure_id = _procedureId
			End Function
		End Class
	End Class
End Namespace
