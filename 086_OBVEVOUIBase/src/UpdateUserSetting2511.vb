' Migration step for 2.5.11.0. In the default layouts of MailOut grid and MailIn grid it makes
' mail_number sort ascending with sort index 1. All other grids go through the base Update with
' empty tables, so they stay unchanged.
Imports OBVEVO.Common.CS
Imports System.Collections.Specialized


Public Class UpdateUserSetting2511
	Inherits BaseUpdateUserSettings

	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2511))
		m_version = New Version(2, 5, 11, 0)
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
		Return MakeHashtable(New ArrayList())
	End Function

	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
		Return New Specialized.StringCollection
	End Function

	''' <summary>
	''' Обновление свойство столбцов (размер , заголовок)
	''' </summary>
	Public Overrides Sub Update(ByVal GridName As String)
		Select Case GridName
			Case "MailOut grid"
				' Both mail grids take the same sort fix instead of the base Update.
				UpdateDefaultSort(GridName)
			Case "MailIn grid"
				UpdateDefaultSort(GridName)
			Case Else
				MyBase.Update(GridName)
		End Select
	End Sub

	Private Sub UpdateDefaultSort(ByVal GridName As String)
		Dim ColumnNodeList As Xml.XmlNodeList = GetSectionColumnSettings(GridName)

		For Each xnde As Xml.XmlNode In ColumnNodeList
			Dim FieldNode As Xml.XmlNode = GetChildColumNode(xnde, "field")
			Dim KeyGridNode As Xml.XmlNode = GetChildColumNode(xnde, "key_grid")
			' Only layouts whose key ends with ".По умолчанию", such as "MailIn grid.По
			' умолчанию", are touched; user-named layouts keep their sort.
			If FieldNode.InnerText = "mail_number" And KeyGridNode.InnerText.EndsWith(".По умолчанию") Then
				GetChildColumNode(xnde, "sortIndex").InnerText = "1"
				' Sort direction is written here as its name, not as the integer the base Update
				' stores.
				GetChildColumNode(xnde, "sortDirection").InnerText = "Ascending"
			End If
		Next
	End Sub
End Class
