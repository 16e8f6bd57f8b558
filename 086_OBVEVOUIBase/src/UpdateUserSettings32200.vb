Imports System.Collections.Specialized
Imports System.Xml

''' <summary>
''' Класс обновления ColumnSetting в UserSetting. Версия 3.22.0.0
''' </summary>
''' <remarks>
''' История изменений:
''' 
''' </remarks>
Public Class UpdateUserSettings32200
	Inherits BaseUpdateUserSettings
#Region " Private Variables "
#Region "Public Constants"

#End Region
#End Region
#Region " Properties "
#Region " Public Properties "

#End Region
#End Region
#Region " Constructors "
	Public Sub New()
		m_Log = log4net.LogManager.GetLogger(GetType(UpdateUserSettings32200))
		m_version = New Version(3, 22, 0, 0)
	End Sub
#End Region
#Region " Functions "
#Region " Public Functions "
	Public Overrides Function GetAddColumn(ByVal GridName As String, ByVal visibale As Boolean) As System.Collections.Hashtable
		Dim aList As New ArrayList
		Select Case GridName
			Case "MailIn grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(6, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "MailOut grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(9, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "MailAgreement grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(5, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			' These two grid names share one case, so both get the leading integer 4.
			Case "MailOrder grid", "MailOther grid"
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(4, "has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
			Case "AccountingSummary grid"
				' This overload also carries a descending sort direction and a trailing 1, unlike
				' the has_pinned_file entries above.
				aList.Add(New Common.CS.UI.Grids.ColumnInfo(18, "date_created", "Дата создания денежной операции", 1, True, False, Common.CS.UI.Grids.GridColumnTypes.ShortDate, Xceed.Grid.SortDirection.Descending, 1))
		End Select
		Return MakeHashtable(aList)
	End Function
	Public Overrides Function GetUpdateColumn(ByVal GridName As String) As System.Collections.Hashtable
		Dim aList As New ArrayList
		Select Case GridName
			Case "AccountingSummary grid"
				' These ten entries for AccountingSummary grid also supply the Width values that
				' Update_Width_Updated copies into saved settings. Editing an entry here therefore
				' also changes the widths that step writes.
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("transaction_date", "Дата", 105, True, True, Common.CS.UI.Grids.GridColumnTypes.ShortDate, Xceed.Grid.SortDirection.Descending, 0))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("info_about_queue", "*", 30, True, True, Common.CS.UI.Grids.GridColumnTypes.String))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("manager_amount", "Средства АУ", 125, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("debtor_amount", "Средства должника", 125, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("deposit_amount", "Задатки", 125, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("pledge_amount", "Залоговый", 125, True, True, Common.CS.UI.Grids.GridColumnTypes.Currency))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("payer", "Контрагент", 320, True, True, Common.CS.UI.Grids.GridColumnTypes.String))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("information_note", "Описание", 580, True, True))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("has_pinned_file", "", 50, True, True, Common.CS.UI.Grids.GridColumnTypes.Boolean))
				aList.Add(New Common.CS.UI.Grids.ColumnInfo("outcome_is_confirmed", "Подтверждённая операция", 10, True, False, Common.CS.UI.Grids.GridColumnTypes.Boolean, Xceed.Grid.SortDirection.None, 2))
			Case Else
		End Select
		Return MakeHashtable(aList)
	End Function
	Public Overrides Sub Update(ByVal GridName As String)

		' The base Update runs first for every grid. The width pass runs afterwards and only for
		' AccountingSummary grid, so its widths are the last ones written in this method.
		MyBase.Update(GridName)
		Select Case GridName
			Case "AccountingSummary grid"
				Update_Width_Updated(GridName)
		End Select
	End Sub

	Private Sub Update_Width_Updated(ByVal pGrid As String)
		Dim machine As XmlNodeList = GetSectionColumnSettings(pGrid)
		' The table is rebuilt from GetUpdateColumn rather than passed in, so the widths written
		' always match the definitions listed above.
		Dim ColumnDefault As Hashtable = GetUpdateColumn(pGrid)

		For Each column As Xml.XmlNode In machine
			Dim fielN As Xml.XmlNode = Me.GetChildColumNode(column, "field")
			Dim widthNode As Xml.XmlNode = Me.GetChildColumNode(column, "width")
			' The lookup key is the column's field text. Stored columns whose field is not among
			' the ten entries, such as date_created, keep their width.
			If ColumnDefault.ContainsKey(fielN.InnerText) Then

				Dim info As Common.CS.UI.Grids.ColumnInfo = ColumnDefault.Item(fielN.InnerText)
				' A column node without a width child is skipped rather than given one, whereas
				' the field child is read without any check.
				If widthNode IsNot Nothing Then widthNode.InnerText = info.Width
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
