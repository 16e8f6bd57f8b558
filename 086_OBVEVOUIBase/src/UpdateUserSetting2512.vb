' Migration step for 2.5.12.0. It resets the sort of the default layouts of MailOut grid and
' MailIn grid: send_date comes first (index 0) and mail_number second (index 1), both ascending.
' Every other column in those layouts loses its sort. All other grids go through the base Update
' with empty tables, so they stay unchanged.
Imports OBVEVO.Common.CS
Imports System.Collections.Specialized


Public Class UpdateUserSetting2512
	Inherits BaseUpdateUserSettings

	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2512))
		m_version = New Version(2, 5, 12, 0)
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

			' User-named layouts are skipped; only keys ending with ".По умолчанию" are reset.
			If KeyGridNode.InnerText.EndsWith(".По умолчанию") Then
				If FieldNode.InnerText = "mail_number" Then
					GetChildColumNode(xnde, "sortIndex").InnerText = "1"
					GetChildColumNode(xnde, "sortDirection").InnerText = "Ascending"
				End If

				' Index 0 makes send_date the primary sort, ahead of mail_number at 1.
				If FieldNode.InnerText = "send_date" Then
					GetChildColumNode(xnde, "sortIndex").InnerText = "0"
					GetChildColumNode(xnde, "sortDirection").InnerText = "Ascending"
				End If

				' For example, a subject column in a default layout gets "-1" and "None".
				' Afterwards only send_date and mail_number sort that layout.
				If Not (FieldNode.InnerText = "send_date" Or FieldNode.InnerText = "mail_number") Then
					GetChildColumNode(xnde, "sortIndex").InnerText = "-1"
					GetChildColumNode(xnde, "sortDirection").InnerText = "None"
				End If
			End If
		Next
	End Sub
End Class
