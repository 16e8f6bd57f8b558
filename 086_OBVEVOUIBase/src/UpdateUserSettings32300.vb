Imports System.Collections.Specialized
Imports System.Xml

Public Class UpdateUserSettings32300
	Inherits BaseUpdateUserSettings
#Region " Constructors "
	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings32300))
		m_version = New Version(3, 23, 0, 0)
	End Sub
#End Region
#Region " Functions "
#Region " Public Functions "

	Public Overrides Sub Update(ByVal GridName As String)
		' The base Update runs for every grid before the extra pass that runs only for the two
		' massa grids.
		MyBase.Update(GridName)
		Select Case GridName
			Case "MassaAllByList grid", "MassaAllByGroup grid"
				Update_Visible_AtBalance(GridName)
		End Select
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		Select Case GridName
			Case "MassaAllByList grid", "MassaAllByGroup grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(13, "at_dm_for_bidding", "*", 30, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
		End Select
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		Dim aList As New ArrayList
		Select Case GridName
			Case "MassaAllByList grid", "MassaAllByGroup grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(16, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
				' This entry uses the overload without a leading integer, unlike the
				' has_pinned_file entry above, which carries 16.
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("at_balance", "На балансе", 80, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

		End Select
		Return MakeHashtable(aList)
	End Function

	Private Sub Update_Visible_AtBalance(ByVal pGrid As String)
		Dim machine As XmlNodeList = GetSectionColumnSettings(pGrid)
		Dim ColumnDefault As Hashtable = GetUpdateColumn(pGrid)

		For Each column As Xml.XmlNode In machine
			Dim fielN As Xml.XmlNode = Me.GetChildColumNode(column, "field")
			Dim Index As Xml.XmlNode = Me.GetChildColumNode(column, "visibleIndex")
			Dim widthNode As Xml.XmlNode = Me.GetChildColumNode(column, "width")
			' Matching compares the field text against the GetUpdateColumn entries for the grid.
			' No key_grid filter is applied, so every stored layout in the section is changed, not
			' only the default one.
			If ColumnDefault.ContainsKey(fielN.InnerText) Then
				Dim info As Common.CS.UI.Grids.ColumnInfo = ColumnDefault.Item(fielN.InnerText)
				With info
					' A negative DefaultVisibleIndex leaves the stored position as it is, so such
					' an entry gets only its width reset. A missing visibleIndex or width node is
					' also skipped.
					If Index IsNot Nothing AndAlso info.DefaultVisibleIndex >= 0 Then Index.InnerText = .DefaultVisibleIndex
					If widthNode IsNot Nothing Then widthNode.InnerText = .Width
				End With
				info = Nothing
			End If
		Next
	End Sub
#End Region
	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As StringCollection
		Dim list As New StringCollection
		Return list
	End Function
#End Region
End Class
