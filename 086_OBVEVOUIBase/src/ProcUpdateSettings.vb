' Upgrades the user settings file when the application version is newer than the version recorded
' in that file. UpdateSetting drives the process, and UpdateUserSettings applies each migration
' step in two passes. The first pass adds columns to the in-memory UserSettings. After a save, the
' file is loaded as XML and each step's Update edits the grids, with the result written to a
' temporary file "<path>tmp". RenameSettingsFile then moves the original to the backup "<path>$"
' and moves the temporary file into its place; settings are reloaded and the product version is
' recorded. On failure RevertSetting restores the backup. CanUseUpdate runs a step only when the
' stored version is below the step's version and the current version is at or above it.
Imports System.IO
Imports System.Xml
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.USettings
Imports System.Text

Public Class ProcUpdateSettings
	''' <summary>
	''' The constructor path is used only to open the file for the XML pass; the other file
	''' operations use UserSettings.Instance.FullPath, which the parameterless Update also passes
	''' in.
	''' </summary>
	Private ReadOnly m_FullPathFile As String
	Sub New(ByVal FullPathFile As String)
		m_FullPathFile = FullPathFile
	End Sub
	Private Sub UpdateSetting()
		' Nothing happens when the running version is equal to or older than the stored one.
		If GetCurrentVersion.CompareTo(GetOldVersion) > 0 Then
			'---------------------------------------------------------
			Dim NewProductInfoSetting As New ProductInfoSetting(Application.ProductName, Application.ProductVersion)
			Dim settingsNow As Common.Settings = Common.Settings.Instance.CloneSettings
			UpdateUserSettings(settingsNow)
			'------------------------
			Try
				' Must run before Reload, so the reload reads the migrated content from the
				' temporary file.
				RenameSettingsFile()
				UserSettings.Instance.Reload()
				settingsNow.Save()
				UpdateProductInfo(NewProductInfoSetting)
				Common.Settings.Instance.RestoreSettings()
			Catch ex As Exception
				' Any failure puts the backup back and then rethrows the original exception.
				RevertSetting()
				Throw
			End Try
			'------------------------
		End If
	End Sub

	''' <summary>
	''' Steps run in list order; each one is then filtered by CanUseUpdate against its own version.
	''' </summary>
	Public Function GetAllUpdateLogic() As IList
		Return New ArrayList From {New UpdateUserSetting1800(), _
				 New UpdateUserSetting1900(), _
				 New UpdateUserSetting2300(), _
				 New UpdateUserSetting2410(), _
				 New UpdateUserSetting2412(), _
				 New UpdateUserSetting2511(), _
				 New UpdateUserSetting2512(), _
				 New UpdateUserSetting2600(), _
				 New UpdateUserSetting2616(), _
				 New UpdateUserSetting2619(), _
				 New UpdateUserSetting2711(), _
				 New UpdateUserSetting3040(), _
				 New UpdateUserSetting32000(),
				 New UpdateUserSetting32001(),
				 New UpdateUserSettings32100(), _
				 New UpdateUserSettings32200(), _
				 New UpdateUserSettings32300(), _
				 New UpdateUserSettings32600(), _
				 New UpdateUserSettings32700(), _
				 New UpdateUserSettings32800(), _
				 New UpdateUserSettings32900(), _
				 New UpdateUserSettings33000(), _
				 New UpdateUserSettings4100(), _
				 New UpdateUserSettings4400(), _
				 New UpdateUserSettings5100(), _
				 New UpdateUserSettings5300(), _
				 New UpdateUserSettings6100(), _
				 New UpdateUserSettings6200()}
	End Function
	Public Shared Sub Update()
		Update(UserSettings.Instance.FullPath)
	End Sub

	Public Shared Sub Update(ByVal FullPathName As String)
		Dim Setting As New ProcUpdateSettings(FullPathName)
		Setting.UpdateSetting()
	End Sub

	''' <summary>
	''' Телекущая версия данных программы
	''' </summary>
	''' <remarks>будет сохранена в файле настроек</remarks>
	Private Function GetOldVersion() As Version

		Dim NProdInfo As ProductInfoSetting = UserSettings.Instance.GetProductInfo
		If NProdInfo IsNot Nothing Then
			Return NProdInfo.Version
		Else
			Dim Version As New Version(1, 7, 4, 0)
			Dim PrdInfo As New ProductInfoSetting("AMA", Version)
			UpdateProductInfo(PrdInfo)

			Return GetOldVersion()
		End If
	End Function

	''' <summary>
	''' версия программы
	''' </summary>
	Private Function GetCurrentVersion() As Version
		Return New Version(Application.ProductVersion)
	End Function

	''' <summary>
	''' Обновление настроек
	''' </summary>
	Private Sub UpdateUserSettings(ByVal RefAms As Common.Settings)
		Dim fsDest As IO.Stream = Nothing
		Dim fsSour As IO.StreamWriter = Nothing
		Try
			'-----------------------
			Dim TargetVer As Version = GetCurrentVersion()
			' Read before anything in this method saves new product info, so this is still the
			' version the file was written with.
			Dim CurrentVer As Version = GetOldVersion()

			If CurrentVer < New Version(3, 0, 1, 0) Then
				UserSettings.Instance.ClearSectionSettings()
			End If
			'-----------------------
			Dim SettingDoc As New XmlDocument
			Dim AllSettingUpdateLogics As IList = GetAllUpdateLogic()

			' First pass: steps that apply add missing columns to the in-memory grid settings.
			For Each GridAddedSetting As BaseUpdateUserSettings In AllSettingUpdateLogics
				AddNewColumns(GridAddedSetting, TargetVer, CurrentVer)
			Next

#Region " Обновление Заголовка и размера столбцов "
			'-----------------------
			Util.SetNotReadOnly(UserSettings.Instance.FullPath)
			' Saving here lets the XML pass see the columns added by the first pass.
			UserSettings.Instance.Save()

			' Read and written with Encoding.Default, so the file keeps the same encoding.
			fsDest = New FileStream(FullPath, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
			Dim sr As New StreamReader(fsDest, Encoding.Default)
			SettingDoc.Load(sr)

			' Second pass: each step that applies edits the loaded XML document.
			For Each GridAddedSetting As BaseUpdateUserSettings In AllSettingUpdateLogics
				SetUserSettings(GridAddedSetting, TargetVer, CurrentVer, SettingDoc)
			Next
#End Region

			' The result goes to the temporary file; the original file is replaced only later by
			' RenameSettingsFile.
			fsSour = New StreamWriter(TempFileName, False, Encoding.Default)
			SettingDoc.Save(fsSour)
			fsSour.Close()
			sr.Close()
		Finally
			' Both streams are disposed even when an exception skips the Close calls above.
			If fsDest IsNot Nothing Then
				CType(fsDest, IDisposable).Dispose()
			End If
			If fsSour IsNot Nothing Then
				CType(fsSour, IDisposable).Dispose()
			End If

		End Try
	End Sub

	''' <summary>
	''' Обновление свойств столбцов
	''' </summary>
	Public Sub SetUserSettings(ByVal logic As BaseUpdateUserSettings, ByVal TargetVer As Version, ByVal CurrentVer As Version, ByVal SettingDoc As XmlDocument)
		If Not CanUseUpdate(logic, TargetVer, CurrentVer) Then
			Exit Sub
		End If
		' Init binds this step to the document before any Update call uses its namespace manager.
		logic.Init(SettingDoc)

		' Only the grid names listed here go through the XML pass.
		logic.Update("Assembly grid")
		logic.Update("DebtorsDebt grid")
		logic.Update("MassaGroups grid")
		logic.Update("MassaAllByGroup grid")
		logic.Update("MassaAllByList grid")
		logic.Update("DebtorsProperty grid")
		logic.Update("Procedures templates grid")
		logic.Update("RegistryClaim grid")
		logic.Update("MailIn grid")
		logic.Update("MailOut grid")
		logic.Update("MailRegistry grid")
		logic.Update("MailAgreement grid")
		logic.Update("MailOrder grid")
		logic.Update("MailOther grid")
		logic.Update("RegistryCreditor grid")
		logic.Update("RegistryClaimCur grid")
		logic.Update("RegistryClaimBuildings grid")
		logic.Update("RegistryCreditorCur grid")
		logic.Update("AccountingAll grid")
		logic.Update("AccountingIncome grid")
		logic.Update("AccountingOutcome grid")
		logic.Update("AccountingSummary grid")
	End Sub

	''' <summary>
	''' Добавление новых настроек для грида
	''' </summary>
	''' <param name="logic">настраеваемый объект</param>
	''' <param name="TargetVer">Текущая версия программы</param>
	''' <param name="CurrentVer">Версия данных программы</param>
	Public Sub AddNewColumns(ByVal logic As BaseUpdateUserSettings, ByVal TargetVer As Version, ByVal CurrentVer As Version)
		If Not CanUseUpdate(logic, TargetVer, CurrentVer) Then
			Exit Sub
		End If
		' The step receives every grid's settings and decides per grid what to add.
		logic.AddNewColumns(UserSettings.Instance.GetAllGridSettings())
	End Sub

	''' <summary>
	''' Проверка можно ли обновлять настройки
	''' </summary>
	''' <param name="logic">настраеваемый объект</param>
	''' <param name="TargetVer">Текущая версия программы</param>
	''' <param name="CurrentVer">Версия данных программы</param>
	Public Function CanUseUpdate(ByVal logic As BaseUpdateUserSettings, ByVal TargetVer As Version, ByVal CurrentVer As Version) As Boolean
		Return CurrentVer.CompareTo(logic.GetVersion) < 0 AndAlso Not TargetVer.CompareTo(logic.GetVersion) < 0
	End Function

	''' <summary>
	''' обновление версии
	''' </summary>
	''' <param name="NewProductInfoSetting">Текущая версия программы</param>
	Private Sub UpdateProductInfo(ByVal NewProductInfoSetting As ProductInfoSetting)
		' Records the version in the settings and saves them straight away.
		UserSettings.Instance.AddProductInfo(NewProductInfoSetting)
		Util.SetNotReadOnly(UserSettings.Instance.FullPath)
		UserSettings.Instance.Save()
	End Sub

	Public Sub RevertSetting()
		Dim BakFileName As String = UserSettings.Instance.FullPath & "$"
		' With a backup present, it replaces the current file and is reloaded; otherwise the
		' in-memory settings are saved over the file.
		If File.Exists(BakFileName) Then
			If File.Exists(UserSettings.Instance.FullPath) Then
				Util.SetNotReadOnly(UserSettings.Instance.FullPath)
				File.Delete(UserSettings.Instance.FullPath)
			End If
			File.Move(BakFileName, UserSettings.Instance.FullPath)
			UserSettings.Instance.Reload()
			Exit Sub
		End If
		Util.SetNotReadOnly(UserSettings.Instance.FullPath)
		UserSettings.Instance.Save()
	End Sub

	''' <summary>
	''' Переименование фаила настроек
	''' </summary>
	Private Function RenameSettingsFile() As Boolean
		Dim BakFileName As String = UserSettings.Instance.FullPath & "$"
		Dim OldFileName As String = UserSettings.Instance.FullPath
		Dim NewFileName As String = TempFileName

		' A stale backup is deleted first, because File.Move fails when its destination exists.
		If File.Exists(BakFileName) Then File.Delete(BakFileName)

		Try
			File.Move(OldFileName, BakFileName)
			File.Move(NewFileName, OldFileName)

			Return True
		Catch ex As Exception
			' Restores only when the first move succeeded and the second did not, which leaves the
			' original path empty.
			If File.Exists(BakFileName) AndAlso Not File.Exists(OldFileName) Then File.Move(BakFileName, OldFileName)
			Throw
		End Try
	End Function

	''' <summary>
	''' Врем. файл
	''' </summary>
	Private ReadOnly Property TempFileName() As String
		Get
			' For a settings path "settings.xml" this gives "settings.xmltmp".
			Return String.Format("{0}{1}", UserSettings.Instance.FullPath, "tmp")
		End Get
	End Property

	''' <summary>
	''' путь к setting файлу
	''' </summary>
	Public ReadOnly Property FullPath() As String
		Get
			Return m_FullPathFile
		End Get
	End Property

End Class
