Imports System.Collections.Specialized

Public Class UpdateUserSettings32600
	Inherits BaseUpdateUserSettings
	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings32600))
		m_version = New Version(3, 26, 0, 0)
	End Sub

	Public Overrides Sub Update(ByVal GridName As String)
		MyBase.Update(GridName)
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		' Each grid gets its own pair of numeric arguments: 5 and 90 for RegistryCreditor grid, 12
		' and 110 for RegistryClaim grid, and 3 and 100 for RegistryCreditorCur grid. Any other
		' grid name gets an empty list.
		Select Case GridName
			Case "RegistryCreditor grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(5, "_paid_sum", "Погашено, руб.", 90, True, False, Common.CS.UI.Grids.GridColumnTypes.Currency))
			Case "RegistryClaim grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(12, "_paid_percent", "Погашено, %", 110, True, False, Common.CS.UI.Grids.GridColumnTypes.Currency))
			Case "RegistryCreditorCur grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(3, "_paid_sum", "Погашено, руб.", 100, True, False, Common.CS.UI.Grids.GridColumnTypes.Currency))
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
End Class
