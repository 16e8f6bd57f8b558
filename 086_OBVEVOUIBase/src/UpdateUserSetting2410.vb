Imports OBVEVO.Common.CS
Imports System.Collections.Specialized


Public Class UpdateUserSetting2410
	Inherits BaseUpdateUserSettings

	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2410))
		m_version = New Version(2, 4, 1, 0)
	End Sub

	''' <summary>
	''' возвращает заголовок и размеры столбцов
	''' </summary>
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim Result As New ArrayList
		Select Case GridName
			Case "RegistryClaim grid"
				Result.Add(New Common.CS.UI.Grids.ColumnInfo(1, "canvote", "Голосующее", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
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

	''' <summary>
	''' Обновление свойство столбцов (размер , заголовок)
	''' </summary>
	Public Overrides Sub Update(ByVal GridName As String)
		Select Case GridName
			Case "RegistryClaim grid"
				' The new column comes from the add pass, which runs earlier. Here only
				' positions are shifted.
				UpdateField("include", GridName)
			Case Else
				MyBase.Update(GridName)
		End Select
	End Sub

	''' <summary>
	''' Shifts visibleIndex by one for "include" and for every later node in document order,
	''' within the same layout. Example: include at 2, next at 3 becomes 3 and 4.
	''' </summary>
	Private Sub UpdateField(ByVal FieldBeforeItem As String, ByVal GridName As String)
		Dim ColumnNodeList As Xml.XmlNodeList = GetSectionColumnSettings(GridName)

		' The layouts (key_grid) in which the field has been met.
		Dim FoundLayouts As New StringCollection

		For Each xnde As Xml.XmlNode In ColumnNodeList
			Dim FieldNode As Xml.XmlNode = GetChildColumNode(xnde, "field")
			Dim LayoutKey As String = GetChildColumNode(xnde, "key_grid").InnerText
			If FieldNode.InnerText = FieldBeforeItem Then FoundLayouts.Add(LayoutKey)
			If FoundLayouts.Contains(LayoutKey) Then
				Dim visibleIndexNode As Xml.XmlNode = GetChildColumNode(xnde, "visibleIndex")
				' visibleIndex must exist and hold an integer, or this throws.
				visibleIndexNode.InnerText = CInt(visibleIndexNode.InnerText) + 1
			End If
		Next
	End Sub

	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection
		Return New StringCollection
	End Function

End Class
