' Describes per-grid column changes tied to version 2.4.12: one column is added to the creditor
' registry grid, while the update and delete lists stay empty.
Imports OBVEVO.Common.CS

Public Class UpdateUserSetting2412
	Inherits BaseUpdateUserSettings

	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2412))
		m_version = New Version(2, 4, 12, 0)
	End Sub

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim Result As New ArrayList
		' Any other grid name falls through the Select, so an empty table is returned.
		Select Case GridName
			Case "RegistryCreditor grid"
				' Always visible, whatever the layout's default flag.
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(1, "note", "Отметки", 150, True, True))
		End Select
		Return MakeHashtable(Result)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
		Dim Result As New ArrayList()
		Return MakeHashtable(Result)
	End Function

	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
		' No column names are listed for deletion, whatever grid is asked for.
		Return New Specialized.StringCollection
	End Function

End Class
