Imports System.Collections.Specialized

''' <summary>
''' Класс обновления ColumnSetting в UserSetting. Версия 3.0.4
''' </summary>
''' <remarks>
''' История изменений:
''' 
''' </remarks>
Public Class UpdateUserSetting3040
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
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting3040))
		m_version = New Version(3, 0, 4, 0)
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		Dim aList As New ArrayList
		' This ColumnInfo uses the overload without a leading integer, unlike the added columns in
		' other steps. Any other grid name gets an empty list.
		Select Case GridName
			Case "Assembly grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("Number", "Номер", 100, True, False))

		End Select
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As StringCollection
		Dim list As New StringCollection
		Return list
	End Function


End Class
