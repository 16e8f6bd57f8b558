Imports System.Collections.Specialized
Imports System.Xml

'''<summary>
''' Класс обновления ColumnSetting в UserSetting. Версия 2.6
'''</summary>
'''<remarks>
''' История изменений:
''' 
'''</remarks>    
Public Class UpdateUserSetting2600
	Inherits BaseUpdateUserSettings
#Region " Private Variables "
#Region "Public Constants"
#End Region
#End Region
#Region " Properties "
#Region " Public Properties "


#End Region
#End Region
	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2600))
		m_version = New Version(2, 6, 0, 0)
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		Dim aList As New ArrayList
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As StringCollection
		Dim list As New StringCollection
		Return list
	End Function
	Public Overrides Sub Update(ByVal GridName As String)

		' For RegistryCreditor grid the base Update is not called, so the sort rewrite below is
		' the only change made to that grid.
		Select Case GridName
			Case "RegistryCreditor grid"
				Update_Sort_RegistryCreditor(GridName)
			Case Else
				MyBase.Update(GridName)
		End Select
	End Sub
	Private Sub Update_Sort_RegistryCreditor(ByVal pGrid As String)
		Dim machine As XmlNodeList = GetSectionColumnSettings(pGrid)

		For Each column As Xml.XmlNode In machine

			Dim fielN As Xml.XmlNode = Me.GetChildColumNode(column, "field")

			' Only nodes whose key_grid text ends with the ".По умолчанию" suffix are touched;
			' every other saved layout keeps its sort. For example, number_line gets sortIndex 0
			' and creditor_no gets 1, both Ascending, while any other field gets -1 and None.
			If Me.GetChildColumNode(column, "key_grid").InnerText.EndsWith(".По умолчанию") Then
				If fielN.InnerText = "number_line" Then
					Me.GetChildColumNode(column, "sortIndex").InnerText = 0
					Me.GetChildColumNode(column, "sortDirection").InnerText = "Ascending"
				End If
				If fielN.InnerText = "creditor_no" Then
					Me.GetChildColumNode(column, "sortIndex").InnerText = 1
					Me.GetChildColumNode(column, "sortDirection").InnerText = "Ascending"
				End If
				If Not (fielN.InnerText = "number_line" Or fielN.InnerText = "creditor_no") Then
					Me.GetChildColumNode(column, "sortIndex").InnerText = -1
					Me.GetChildColumNode(column, "sortDirection").InnerText = "None"
				End If
			End If
		Next


	End Sub


End Class
