Imports System.Collections.Specialized

''' <summary>
''' Класс обновления ColumnSetting в UserSetting. Версия 3.20
''' </summary>
''' <remarks>
''' История изменений:
''' 
''' </remarks>
Public Class UpdateUserSetting32000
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
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting32000))
		m_version = New Version(3, 20, 0, 0)
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		' Example: AccountingAll grid gets 10, AccountingIncome and AccountingOutcome get 5,
		' AccountingSummary gets 9, and both massa grids get 13. Any name not listed returns an
		' empty list.
		Select Case GridName
			Case "AccountingAll grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(10, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "AccountingIncome grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(5, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "AccountingOutcome grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(5, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "AccountingSummary grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(9, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "MassaAllByGroup grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(13, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "MassaAllByList grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(13, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))

		End Select
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		' No column definitions change in this step for any grid.
		Dim aList As New ArrayList

		Return MakeHashtable(aList)
	End Function
	
	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As StringCollection
		Dim list As New StringCollection
		Return list
	End Function	
End Class
