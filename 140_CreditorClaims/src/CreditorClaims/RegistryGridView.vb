' Grid control for the registry views that keeps the saved filters of two paired grids in step.
' The constructor turns on the instruction display and the bottom panel, and LoadInterface empties
' that panel after the base load. When settings are saved, the current grid's filter name and up
' to two of its parameter rows are copied into the other grid's section settings. A nested
' comparer orders values by their position in the creditor queue list.
Option Strict Off
Option Explicit On

Imports OBVEVO.Common
Imports OBVEVO.Common.CS

Imports OBVEVO.UIBase

Namespace CreditorClaims
Partial Public Class RegistryGridView
	Inherits ExtGridControl

#Region " Конструкторы и инициализация"

	Public Sub New()
		MyBase.New()
		MyBase.IsShowInstruction = True
		InitPanels()
	End Sub

	''' <summary>
	''' Инициализация панелей.
	''' </summary>
	''' <remarks>
	''' Выделено в отдельную процедуру чтобы наследники могли отказываться от тех или иных панелей.
	''' </remarks>
	Private Sub InitPanels()
		pnlBodyBottom.Visible = True
	End Sub

#End Region ' Конструкторы и инициализация

	Public Overrides Sub LoadInterface(keepIdentification As Boolean)
		MyBase.LoadInterface(keepIdentification)
		pnlBodyBottom.Controls.Clear()
	End Sub

	'обновление настроек фильтра
	Public Overrides Sub OnSettingsSaved()
		' Picks the paired grid: "RegistryClaimCur grid" maps to "RegistryCreditorCur grid", and
		' any other name, including the creditor grid itself, maps to "RegistryClaimCur grid".
		Dim grid As String = IIf(GridName = "RegistryClaimCur grid", "RegistryCreditorCur grid", "RegistryClaimCur grid")
        Dim currentSettings As USettings.SectionSettings = USettings.UserSettings.Instance.GetSafeSectionSettings(GridName, WorkspaceState.CachedTitle)
		Dim parentSettings As USettings.SectionSettings = USettings.UserSettings.Instance.GetSafeSectionSettings(grid, WorkspaceState.CachedTitle)

		' With no active filter, both sections lose their filter, so the pair stays consistent.
		If ContentViewState.CurrentFilter Is Nothing Then
			currentSettings.Filter = Nothing
			parentSettings.Filter = Nothing
			Return
		End If

		' The paired grid's old filter is removed from storage before a new one is fetched by the
		' current filter's name.
		If parentSettings.Filter IsNot Nothing Then USettings.UserSettings.Instance.DeleteFilterSettings(parentSettings.Filter.Key)

		'получаем настройки фильтра
        Dim filterSettings As USettings.FilterSettings = USettings.UserSettings.Instance.GetSafeFilterSettings(grid, ContentViewState.CurrentFilter.Name, WorkspaceState.CachedTitle)

		parentSettings.Filter = filterSettings

		'очищаем набор строк фильтрующих таблицу
		parentSettings.Filter.FilterParams.Clear()

		'не более двух строк бывает
		Dim i As Integer = 0
		' Only the first two parameter rows are copied, and any third or later row is dropped.
		For Each paramSettings As USettings.FilterParamSettings In currentSettings.Filter.FilterParams
			If i >= 2 Then Exit For

            Dim filterProp As USettings.FilterParamSettings = parentSettings.Filter.AddFilterParamSettings(paramSettings.Id)

			filterProp.CompareVariant = paramSettings.CompareVariant
			filterProp.Value2ToCompare = paramSettings.Value2ToCompare
			filterProp.ValueToCompare = paramSettings.ValueToCompare

			i = i + 1
		Next
	End Sub

#Region " Вспомогательные процедуры "

	Friend Shared Sub SendDatamartStatistic()
		CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.important_siobr_menu, Nothing)
	End Sub

	Public Class QueueOrderComparer
		Implements IComparer

		Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
			Dim retVal As Int32 = 0

			Dim arrayCreditorQueueCur As ArrayList = StringUtils.ListCreditorQueueCur()

			' Queue entries sort by their index in the list. If either value is absent, both fall
			' back to ordinary string comparison, so two unknown strings compare alphabetically.
			If (arrayCreditorQueueCur.Contains(x)) AndAlso (arrayCreditorQueueCur.Contains(y)) Then
				retVal = (arrayCreditorQueueCur.IndexOf(x)).CompareTo(arrayCreditorQueueCur.IndexOf(y))
			Else
				retVal = String.Compare(CStr(x), CStr(y))
			End If

			Return retVal
		End Function
	End Class

	Public Overridable Function ViewType() As System.Type
		Return GetType(RegistryGridView)
	End Function

#End Region

End Class
End Namespace
