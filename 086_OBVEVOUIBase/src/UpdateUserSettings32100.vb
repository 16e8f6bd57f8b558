Imports System.Collections.Specialized
Imports System.Xml

''' <summary>
''' Класс обновления ColumnSetting в UserSetting. Версия 3.21.0.0
''' </summary>
''' <remarks>
''' История изменений:
''' 
''' </remarks>
Public Class UpdateUserSettings32100
	Inherits BaseUpdateUserSettings
#Region " Private Variables "
#End Region
#Region " Properties "
#Region " Public Properties "

#End Region
#End Region
#Region " Constructors "
	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings32100))
		m_version = New Version(3, 21, 0, 0)
	End Sub
#End Region

	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visible As Boolean) As System.Collections.Hashtable
		Dim aList As New ArrayList
		Return MakeHashtable(aList)
	End Function

	Public Overrides Function GetDeleteColumn(ByVal GridName As String) As System.Collections.Specialized.StringCollection
		Dim list As New StringCollection
		Return list
	End Function

	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		Dim aList As New ArrayList

		Return MakeHashtable(aList)
	End Function

	Public Overrides Sub Update(ByVal GridName As String)
		' The two matched grids skip MyBase.Update, and each passes a literal grid name equal to
		' GridName.
		Select Case GridName
			Case "MailOut grid"
				Update_Sort_Total("MailOut grid", "declared_amount")
			Case "MailRegistry grid"
				Update_Sort_Total("MailRegistry grid", "russian_post_batch_amount")
			Case Else
				MyBase.Update(GridName)
		End Select
	End Sub

	''' <summary>
	''' При обновлении нужно выставлять настройки колонки, тк в предыдущей версии у первой было выравнивание по центру
	''' </summary>
	''' <param name="pGrid"></param>
	''' <param name="ColumnName"></param>
	''' <remarks></remarks>
	Private Sub Update_Sort_Total(ByVal pGrid As String, ByVal ColumnName As String)
		Dim machine As XmlNodeList = GetSectionColumnSettings(pGrid)

		For Each column As Xml.XmlNode In machine

			Dim fielN As Xml.XmlNode = Me.GetChildColumNode(column, "field")

			' Only default-layout nodes for the named field change. For example, in MailOut grid
			' the declared_amount column gets the #,##0.00 format and Left alignment, while other
			' columns and other layouts keep their settings.
			If Me.GetChildColumNode(column, "key_grid").InnerText.EndsWith(".По умолчанию") AndAlso fielN.InnerText = ColumnName Then
				Me.GetChildColumNode(column, "formatSpecifer").InnerText = "#,##0.00"
				Me.GetChildColumNode(column, "aligment").InnerText = "Left"
			End If
		Next
	End Sub
End Class
