' Finds rows of a PropsDataTable by the lowercased first dot-separated segment of dataname, by
' param_id, or by that segment plus a substring; each search scans rows in order and returns the
' first match, or Nothing (False for IsParamID).
Imports OBVEVO.Data.InternalDS
Namespace BO
Public Class PropsBO
	Protected Shared SepChar() As Char = {"."}

	Public Shared Function FindPropsRow(ByVal propstable As PropsDataTable, ByVal name As String) As PropsRow
		For Each Row As PropsRow In propstable.Rows
			' Only the dataname segment before the first dot is lowered, so name must already be
			' lowercase to match.
			If Row.dataname.Split(SepChar)(0).ToLower = name Then
				Return Row
			End If
		Next
		Return Nothing
	End Function

	Public Shared Function FindPropsRow(ByVal propstable As PropsDataTable, ByVal param_id As Guid) As PropsRow
		For Each Row As PropsRow In propstable.Rows
			If Row.param_id = param_id Then
				Return Row
			End If
		Next
		Return Nothing
	End Function

	Public Shared Function FindPropsRowWithIntTail(ByVal propstable As PropsDataTable, ByVal name As String, ByVal subname As String, _
		ByVal type As String) As PropsRow
		Dim names() As String = name.Split(SepChar)
		' A numeric last segment becomes a dot suffix, so "x.07" gives ".7"; any other segment
		' gives no suffix.
		Dim z As String = names(names.Length - 1)
		Try
			Dim rez As Integer = Integer.Parse(z)
			z = "." & rez.ToString
		Catch ex As FormatException
			z = ""
		End Try

		For Each Row As PropsRow In propstable.Rows
			If (Row.dataname.Split(SepChar)(0).ToLower = type) AndAlso (Row.dataname.ToLower.IndexOf(subname + z) > -1) Then
				Return Row
			End If
		Next
		Return Nothing
	End Function

	Public Shared Function IsParamID(ByVal table As PropsDataTable, ByVal param_id As Guid) As Boolean
		Dim row As PropsRow
		For Each row In table.Rows
			If row.param_id = param_id Then
				Return True
			End If
		Next row
		Return False
	End Function
End Class
End Namespace
