' Migration step for 1.8.0.0. It adds a quantity column to MassaGroups and an is_return column to
' MailOut. It also sets new titles and widths for columns of MassaAllByGroup, MassaGroups and
' DebtorsDebt, and deletes nothing. Any other grid name gets an empty table, so it is left
' unchanged.
Imports OBVEVO.Common.CS


Public Class UpdateUserSetting1800
	Inherits BaseUpdateUserSettings

	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting1800))
		' CanUseUpdate compares this value with the stored and current versions.
		m_version = New Version(1, 8, 0, 0)
	End Sub

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim Result As New ArrayList()
		Select Case GridName
			Case "MassaGroups grid"
				' The column's visibility follows the visibale argument, which is the grid's
				' IsDefault value; is_return below is always passed True.
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(3, "quantity", "Единиц", 70, True, visibale))
			Case "MailOut grid"
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(7, "is_return", "Возврат", 70, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
		End Select
		Return MakeHashtable(Result)
	End Function

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
		Dim Result As New ArrayList()
		Select Case GridName
			Case "MassaAllByGroup grid"
				' Each field name may appear once per grid, because MakeHashtable keys the table
				' by field name.
				Result.Add(New Common.CS.UI.Grids.ColumnInfo("quantity", "Единиц", 100, True, True))
				Result.Add(New Common.CS.UI.Grids.ColumnInfo("price_balance", "Первонач. стоим.", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				Result.Add(New Common.CS.UI.Grids.ColumnInfo("price_permanent", "Остат. стоимость", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				Result.Add(New Common.CS.UI.Grids.ColumnInfo("price_estimation", "Оценочн. стоим.", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
			Case "MassaGroups grid"
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(4, "balans_sum", "Первонач. стоим.", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(5, "ostat_sum", "Остат. стоимость", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(6, "otsen_sum", "Оценочн. стоим.", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(7, "prodazh_sum", "Цена продажи", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
			Case "DebtorsDebt grid"
				' This entry also carries Ascending, which the base Update writes as its integer
				' value into sortDirection.
				Result.Add(New Common.CS.UI.Grids.ColumnInfo("DebtNumber", "Номер", 20, True, True, Xceed.Grid.SortDirection.Ascending, 0))
				Result.Add(New Common.CS.UI.Grids.ColumnInfo("Summ", "Сумма задолженности", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
		End Select
		Return MakeHashtable(Result)
	End Function

	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
		' An empty collection means the base Update removes no columns.
		Return New Specialized.StringCollection
	End Function

End Class
