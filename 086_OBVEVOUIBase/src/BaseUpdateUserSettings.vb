' Migrates a saved grid-settings XML document from one program version to the next. A subclass
' lists, for each grid name, the columns to add, the columns to change and the columns to remove.
' Update walks the column nodes of one grid. It rewrites title, minwidth, visibleIndex and
' sortDirection for listed columns and detaches deleted ones. AddNewColumns works on in-memory
' grid settings objects rather than on XML. Init must run before Update, GetSectionColumnSettings
' or GetChildColumNode, because it stores the document and builds the namespace manager they query
' with.
Imports System.Collections.Generic
Imports System.Xml

Public MustInherit Class BaseUpdateUserSettings

	Protected m_Log As log4net.ILog
	Protected m_version As Version

	Private m_SettingDoc As XmlDocument
	''' <summary>
	''' Prefix used in every XPath expression of this class; Init binds it to the namespace URI of
	''' the document's root element.
	''' </summary>
	Private RootNodeNamespace As String = "dc"
	Private ns_manager As XmlNamespaceManager

	Public Sub Init(ByVal SettingDoc As XmlDocument)
		m_SettingDoc = SettingDoc
		ns_manager = New XmlNamespaceManager(m_SettingDoc.NameTable)
		' XPath 1.0 matches unprefixed names only against elements with no namespace, so the
		' root's namespace must be bound to a prefix for queries to find anything.
		ns_manager.AddNamespace(RootNodeNamespace, RootNode.NamespaceURI)
	End Sub

	''' <summary>
	''' The visibale argument receives GridSettings.IsDefault from AddNewColumns.
	''' </summary>
	Public MustOverride Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
	Public MustOverride Function GetUpdateColumn(ByVal GridName As String) As Hashtable
	Public MustOverride Function GetDeleteColumn(ByVal GridName As String) As Specialized.StringCollection

	''' <summary>
	''' Обновление свойство столбцов (размер , заголовок)
	''' </summary>
	Public Overridable Sub Update(ByVal GridName As String)
		Dim ColumnNodeList As XmlNodeList = GetSectionColumnSettings(GridName)

		Dim UpdateColumns As Hashtable = GetUpdateColumn(GridName)
		Dim DeleteColumns As Specialized.StringCollection = GetDeleteColumn(GridName)

		' The nodes are copied into a list so the loop walks a fixed snapshot while RemoveChild
		' detaches nodes from the document.
		Dim ColumnNodes As New List(Of XmlNode)
		For Each xnde As XmlNode In ColumnNodeList
			ColumnNodes.Add(xnde)
		Next

		For Each xnde As XmlNode In ColumnNodes
			Dim FieldNode As XmlNode = GetChildColumNode(xnde, "field")
			Dim TitleNode As XmlNode = GetChildColumNode(xnde, "title")
			Dim widthNode As XmlNode = GetChildColumNode(xnde, "minwidth")
			Dim visibleIndexNode As XmlNode = GetChildColumNode(xnde, "visibleIndex")
			Dim SortDirectionNode As XmlNode = GetChildColumNode(xnde, "sortDirection")

			' Every column node is expected to have field, title, minwidth, visibleIndex and
			' sortDirection children, because GetChildColumNode returns Nothing for an absent
			' child. The field text is the key into the subclass's table.
			If UpdateColumns.ContainsKey(FieldNode.InnerText) Then
				Dim ColumnInfo As Common.CS.UI.Grids.ColumnInfo = CType(UpdateColumns(FieldNode.InnerText), Common.CS.UI.Grids.ColumnInfo)

				m_Log.InfoFormat("Update fild={0}, last value Title={1}, new value Title={2}", FieldNode.InnerText, TitleNode.InnerText, ColumnInfo.Title)
				TitleNode.InnerText = ColumnInfo.Title
				m_Log.InfoFormat("Update fild={0}, last value Minwidth={1}, new value Minwidth={2}", FieldNode.InnerText, widthNode.InnerText, ColumnInfo.Width)
				widthNode.InnerText = ColumnInfo.Width

				' A DefaultVisibleIndex of 0 or less leaves the stored index as it is; a value of
				' 4 writes "4".
				If ColumnInfo.DefaultVisibleIndex > 0 Then
					visibleIndexNode.InnerText = ColumnInfo.DefaultVisibleIndex.ToString
				End If

				m_Log.InfoFormat("Update field={0}, last value SortDirection={1}, new value SortDirection={2}", FieldNode.InnerText, SortDirectionNode.InnerText, ColumnInfo.SortDir)
				' The sort direction is stored as its integer value, not as its name.
				SortDirectionNode.InnerText = CInt(ColumnInfo.SortDir)

				ColumnInfo = Nothing
			End If

			' Deletion is checked after the update, so a field listed in both tables is updated
			' and then removed. GetSectionColumnSettings selects direct children of the root
			' element, so removing the node from RootNode detaches it.
			If DeleteColumns.Contains(FieldNode.InnerText) Then
				m_Log.InfoFormat("Remove fild={0}", FieldNode.InnerText)
				RootNode.RemoveChild(xnde)
			End If
		Next

		UpdateColumns.Clear()
		DeleteColumns.Clear()
	End Sub

	''' <summary>
	''' Добавление новых столбцов
	''' </summary>
	Public Sub AddNewColumns(ByVal AllGridSettings As IList)
		' Each item of the list must be a GridSettings; IsDefault decides the visibility passed to
		' GetAddColumn.
		For Each GridSettings As Common.CS.USettings.GridSettings In AllGridSettings
			Dim [Default] As Boolean = GridSettings.IsDefault
			Dim ColumnInfos As Hashtable = GetAddColumn(GridSettings.Grid, [Default])

			If ColumnInfos.Count > 0 Then
				'Получаем список колонок которые есть в настройках
				'и удаляем ColumnInfo для компенсации
				For Each ColumnSettings As Common.CS.USettings.ColumnSettings In GridSettings.Columns
					' Columns the grid already has are dropped from the table, so FillGridSettings
					' gets only the missing ones. For example, if the grid already holds quantity,
					' a table of {quantity} becomes empty.
					If ColumnInfos.Contains(ColumnSettings.Name) Then
						ColumnInfos.Remove(ColumnSettings.Name)
					End If
				Next

				Common.CS.UI.Helpers.GridHelper.FillGridSettings(GridSettings, New ArrayList(ColumnInfos.Values))

				'Заполняем недостающию инф., но здесь она уже не зачем
				For Each ColumnInfo As Common.CS.UI.Grids.ColumnInfo In ColumnInfos.Values
					' After filling, each newly added column takes its DefaultVisibleIndex. This
					' relies on GetColumnSettings finding the column just added by
					' FillGridSettings.
					GridSettings.GetColumnSettings(ColumnInfo.FieldName).VisibleIndex() = ColumnInfo.DefaultVisibleIndex
				Next
			End If
		Next
	End Sub

	''' <summary>
	''' Поиск уже существующей ноды
	''' </summary>
	Public Function GetChildColumNode(ByVal ColumnNode As XmlNode, ByVal ChildNodeName As String) As XmlNode
		' Builds a name such as "dc:title" and resolves it relative to the column node.
		Return ColumnNode.SelectSingleNode(String.Format("{0}:{1}", RootNodeNamespace, ChildNodeName), ns_manager)
	End Function

	''' <summary>
	''' версия
	''' </summary>
	Public ReadOnly Property GetVersion() As Version
		Get
			Return m_version
		End Get
	End Property

	''' <summary>
	''' Колекция столбцов у которых настройка принадлежит секции
	''' </summary>
	Public Function GetSectionColumnSettings(ByVal GridName As String) As XmlNodeList
		' For "MailIn grid" this gives
		' dc:DSSettings/dc:DColumnSettings[starts-with(child::dc:key_grid,'MailIn grid')]. Because
		' of starts-with, every layout whose key begins with the grid name matches, for example
		' "MailIn grid.По умолчанию".
		Dim SelectString As String = String.Format("{1}:DSSettings/{1}:DColumnSettings[starts-with(child::{1}:key_grid,'{0}')]", GridName, RootNodeNamespace)
		Return m_SettingDoc.SelectNodes(SelectString, ns_manager)
	End Function

	''' <summary>
	''' Корневая нода Настроек пользователя
	''' </summary>
	Public ReadOnly Property RootNode() As XmlNode
		Get
			Return m_SettingDoc.DocumentElement
		End Get
	End Property

	''' <summary>
	''' Hashtable.Add throws on a repeated FieldName, so each list a subclass builds must hold
	''' unique field names.
	''' </summary>
	Protected Function MakeHashtable(ByVal CollumnInfoList As IList) As Hashtable
		Dim result As Hashtable = New Hashtable
		For Each CollumnInfo As Common.CS.UI.Grids.ColumnInfo In CollumnInfoList
			result.Add(CollumnInfo.FieldName, CollumnInfo)
		Next
		Return result
	End Function

End Class
