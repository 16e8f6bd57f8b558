Imports System.Collections.Specialized

'''<summary>
''' Класс обновления ColumnSetting в UserSetting. Версия 2.7.11
'''</summary>
'''<remarks>
''' История изменений:
''' 
'''</remarks>
Public Class UpdateUserSetting2711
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
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2711))
		m_version = New Version(2, 7, 11, 0)
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		' Grid names other than MassaAllByGroup grid yield an empty list, so nothing is added for
		' them.
		Select Case GridName
			Case "MassaAllByGroup grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(11, "is_write_off", "Списано", 50, True, True))
		End Select
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		Dim aList As New ArrayList
		' UpdateUserSettings32300 also lists at_balance for this grid, with different arguments,
		' so the two entries are not the same definition.
		Select Case GridName
			Case "MassaAllByGroup grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(12, "at_balance", "На балансе", 100, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
		End Select
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As StringCollection
		Dim list As New StringCollection
		Return list
	End Function


End Class
