Imports System.Collections.Specialized
Imports System.Xml

''' <summary>
''' Класс обновления ColumnSetting в UserSetting. Версия 3.20.0.1
''' </summary>
''' <remarks>
''' История изменений:
''' 
''' </remarks>
Public Class UpdateUserSetting32001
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
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSetting32001))
		m_version = New Version(3, 20, 0, 1)
	End Sub
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As Hashtable
		Dim aList As New ArrayList
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		Dim aList As New ArrayList
		Return MakeHashtable(aList)
	End Function
	Public Overrides Sub Update(ByVal GridName As String)
		Select Case GridName
			Case "MailOut grid"
				' For both mail grids the base Update is skipped, so the field rename is the only
				' change made.
				Update_Column("mail_number", "_mail_no", GridName)

			Case "MailIn grid"
				Update_Column("mail_number", "_mail_no", GridName)
			Case Else
				MyBase.Update(GridName)

		End Select
	End Sub
	''' <summary>
	''' The new text is written into the field node itself, so a column stored as mail_number is
	''' afterwards matched by _mail_no. No key_grid filter is applied here, unlike the sort steps,
	''' so every saved layout in the section is renamed.
	''' </summary>
	Private Sub Update_Column(ByVal pColumnName As String, ByVal pnewTitle As String, ByVal pGrid As String)
		Dim machine As XmlNodeList = GetSectionColumnSettings(pGrid)

		For Each column As Xml.XmlNode In machine
			Dim xmlNode As Xml.XmlNode = Me.GetChildColumNode(column, "field")
			If xmlNode.InnerText = pColumnName Then
				xmlNode.InnerText = pnewTitle
			End If
		Next
	End Sub
	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As StringCollection
		Dim list As New StringCollection
		Return list
	End Function
End Class
