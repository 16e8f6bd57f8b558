' Migration step for 1.9.0.0. In Procedures templates grid it renames the field name to
' readablename. Every other grid goes through the base Update with empty tables, so it stays
' unchanged.
Imports OBVEVO.Common.CS
Imports System.Collections.Specialized
Imports System.Xml

Public Class UpdateUserSetting1900 : Inherits BaseUpdateUserSettings

	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting1900))
		m_version = New Version(1, 9, 0, 0)
	End Sub

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Return MakeHashtable(New ArrayList)
	End Function

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As Hashtable
		Dim Result As New ArrayList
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
				UpdateField("name", "readablename", GridName)
			Case Else
				MyBase.Update(GridName)
		End Select
	End Sub

	''' <summary>
	''' Changes only the field text, in every layout of the grid whose field matches; the column's
	''' other child values stay as they were.
	''' </summary>
	Private Sub UpdateField(ByVal OldField As String, ByVal NewField As String, ByVal GridName As String)
		Dim ColumnNodeList As XmlNodeList = GetSectionColumnSettings(GridName)

		For Each xnde As XmlNode In ColumnNodeList
			Dim FieldNode As XmlNode = GetChildColumNode(xnde, "field")
			If FieldNode.InnerText = OldField Then
				FieldNode.InnerText = NewField
			End If
		Next
	End Sub

End Class
