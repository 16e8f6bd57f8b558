Imports System.Collections.Specialized

Public Class UpdateUserSetting2619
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
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting2619))
		m_version = New Version(2, 6, 19, 0)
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
		' Any other grid name gets an empty collection, so nothing is deleted there.
		Select Case GridName
			Case "RegistryClaimBuildings grid"
				list.Add("canvote")
		End Select
		Return list
	End Function


End Class
