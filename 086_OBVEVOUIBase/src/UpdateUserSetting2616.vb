Imports System.Collections.Specialized
Imports System.Xml

Public Class UpdateUserSetting2616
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
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2616))
		m_version = New Version(2, 6, 16, 0)
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		Select Case GridName
			Case "RegistryClaimBuildings grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(1, "canvote", "Голосующее", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
		End Select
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
		Select Case GridName
			Case "RegistryClaimBuildings grid"
				Update_RegistryClaimBuildings("include", GridName)
			Case Else
				MyBase.Update(GridName)
		End Select
	End Sub

	Private Sub Update_RegistryClaimBuildings(ByVal pColumnName As String, ByVal pGrid As String)
		Dim machine As XmlNodeList = GetSectionColumnSettings(pGrid)
		' Starts False, turns True at the include column and stays True for the rest of the loop.
		Dim start As Boolean

		For Each column As Xml.XmlNode In machine
			Dim fieldNode As Xml.XmlNode = Me.GetChildColumNode(column, "field")
			' Example: stored visibleIndex values 3 for a column before include, 4 for include and
			' 5 for the next column become 3, 5 and 6. The shift follows node order rather than
			' visibleIndex order, and if no field matches include nothing changes.
			If start OrElse fieldNode.InnerText = pColumnName Then
				start = True

				Dim indexNode As Xml.XmlNode = Me.GetChildColumNode(column, "visibleIndex")
				indexNode.InnerText = CInt(indexNode.InnerText) + 1
			End If
		Next
	End Sub

End Class
