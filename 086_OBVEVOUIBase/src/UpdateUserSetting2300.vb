' Migration step that adds an inventory_number column to MassaAllByGroup and renames
' procedure_finish to procedure_stop in Procedures templates grid. Other grids go through the base
' Update with empty tables, so they stay unchanged.
Imports OBVEVO.Common.CS
Imports System.Collections.Specialized


Public Class UpdateUserSetting2300
	Inherits BaseUpdateUserSettings

	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2300))
		m_version = New Version(2, 2, 18, 0)
	End Sub

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim Result As New ArrayList
		Select Case GridName
			Case "MassaAllByGroup grid"
				' The new column is passed False for visibility, whatever the visibale argument
				' says.
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(1, "inventory_number", "Инв. №", 50, True, False))
		End Select
		Return MakeHashtable(Result)
	End Function

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
		Dim Result As New ArrayList()
		Return MakeHashtable(Result)
	End Function

	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
		Return New Specialized.StringCollection
	End Function

	''' <summary>
	''' Обновление свойство столбцов (размер , заголовок)
	''' </summary>
	Public Overrides Sub Update(ByVal GridName As String)
		Select Case GridName
			Case "Procedures templates grid"
				' This grid gets the rename instead of the base Update.
				UpdateField("procedure_finish", "procedure_stop", GridName)
			Case Else
				MyBase.Update(GridName)
		End Select
	End Sub

	''' <summary>
	''' Rewrites only the field text in every matching layout; title, width and index are kept.
	''' </summary>
	Private Sub UpdateField(ByVal OldField As String, ByVal NewField As String, ByVal GridName As String)
		Dim ColumnNodeList As Xml.XmlNodeList = GetSectionColumnSettings(GridName)

		For Each xnde As Xml.XmlNode In ColumnNodeList
			Dim FieldNode As Xml.XmlNode = GetChildColumNode(xnde, "field")
			If FieldNode.InnerText = OldField Then
				FieldNode.InnerText = NewField
			End If
		Next
	End Sub

End Class
