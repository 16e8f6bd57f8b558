Imports System.Text
Imports GARTARO.Data.CS
Imports Interop.Instruction
Imports log4net
Imports ManagerProcedureForms
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace App.Analytics.History
''' <summary>
''' Сервис сообщений пользователю при импорте процедуры.
''' </summary>
Public Class ProcedureImportPresenter
    Implements OBVEVO.Interop.IFormImportProcedure

    Private _logger As ILog = LogManager.GetLogger(GetType(ProcedureImportPresenter))

    ''' <summary>
    ''' Отображает сообщение предупреждения о том, что на данный момент процедуры могут быть загружены
    ''' из версий не старше указанной версии.
    ''' </summary>
    ''' <param name="version">Версия отчета с которой на данный момент можно импортировать процедуру.</param>
    ''' <param name="owner"> Указатель на родительское окно.</param>
    Public Sub ShowWarningMessageAboutFileVersionNotPreviewVersion(version As Version, Optional owner As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileVersionNotPreviewVersion
        Dim sb As New StringBuilder()

        ' version must not be Nothing; its ToString goes straight into the text.
        sb.Append("В данный момент доступен импорт процедур только из версий не старше ").Append(version.ToString()).Append(".")

        Dim message = sb.ToString()

        Alert.Warning(owner, message)
    End Sub

    ''' <summary> Отображает сообщение о недоступности импорта процедуры из новой версии программы в более старую.</summary>
    ''' <param name="owner">Ссылка на родительское окно.</param>
    Private Sub ShowWarningMessageAboutFileVersion(Optional owner As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileVersion
        Alert.Warning(owner, "Импорт процедуры из новой версии программы в более старую версию программы недоступен.")
    End Sub

    ''' <summary>
    ''' Проверка актуальности поддержки процедуры АУ
    ''' </summary>
    ''' <returns>Ложь, если срок действия поддержки процедуры истек</returns>
    Private Function IsSupportActive() As Boolean Implements OBVEVO.Interop.IFormImportProcedure.IsSupportActive
        ' Only dates are compared, so support counts as active through the whole of MaxSupportDate
        ' in local time.
        Return WorkspaceState.MaxSupportDate.Date >= Date.Now.Date
    End Function

    ''' <summary> Отображает сообщение об ошибке при несовпадении версии импортируемой базы с текущей версией программы.</summary>
    ''' <param name="owner">Ссылка на родительское окно.</param>
    Private Sub ShowWarningMessageAboutFileVersionNotCurrentVersion(Optional owner As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileVersionNotCurrentVersion
        Alert.Warning(owner, "Версия импортируемой базы не совпадает с текущей версией программы")
    End Sub

    '''<summary>Отображает сообщение об ошибке при неверном формате файла.</summary>
    ''' <param name="owner">Ссылка на родительское окно.</param>
    Private Sub ShowWarningMessageAboutFileIncorrect(Optional owner As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowWarningMessageAboutFileIncorrect
        Dim instruction As String = "экспорт/импорт процедуры"
        Dim description As New StringBuilder
        description.Append("Импортируемый файл не соответствует требованиям к импорту.").AppendLine()
        description.Append("Убедитесь, что вы импортируете XML-файл, который был ранее экспортирован из пункта меню ""Экспорт процедуры"".").AppendLine().AppendLine()
        description.Append("Инструкция: ").Append(instruction)

        Dim fullMessage As String = description.ToString

        ' The link span is located within the final text, so it stays aligned if the wording
        ' changes. The instruction phrase must occur only once, or the first occurrence gets the
        ' link.
        Dim startIndex As Integer = fullMessage.IndexOf(instruction)
        Dim length = instruction.Length

        Dim instructionUrl As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.Instruction_ExportImportProcedure)
        CustomMessageBox.LinkMessageBox.Show(owner, fullMessage, startIndex, length, instructionUrl, Application.ProductName, MessageBoxIcon.Warning, MessageBoxButtons.OK, 350)
    End Sub

    ''' <summary>
    ''' Проверяет валидность количества должников у управляющего в соответствии с ограничением лицензии.
    ''' </summary>
    ''' <param name="managerId">ИД управляющего, для проверки.</param>
    ''' <returns>True|False в зависимости от результата проверки.</returns>
    Public Function IsValidMaxDebtorCountByManager(managerId As Guid) As Boolean Implements OBVEVO.Interop.IFormImportProcedure.IsValidMaxDebtorCountByManager
        ' Any error while reading debtors counts as limit reached, so the import is refused when
        ' the count cannot be obtained.
        Try

            Dim debtors As DeptorDS = BO.DeptorBO.GetByManagerId(managerId, True)

            ' A limit of 0 means unlimited. Otherwise the count must stay below the limit to allow
            ' one more debtor: with a limit of 5, 4 debtors gives True and 5 gives False.
            Return Launcher.Host.MaxDebtors = 0 OrElse debtors.Deptor.Count < Launcher.Host.MaxDebtors

        Catch ex As Exception
            _logger.Error("Произошла ошибка при получении кол-ва должников по АУ.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Отображает сообщение об ошибке при превышении допустимого количества должников на одного управляющего.
    ''' </summary>
    ''' <param name="owner">Ссылка на родительское окно.</param>
    Public Sub ShowMaxDebtorCountReachedWarning(Optional owner As IWin32Window = Nothing) Implements OBVEVO.Interop.IFormImportProcedure.ShowMaxDebtorCountReachedWarning
        LicenseManager3.ShowDebtorLimitReached(owner)
    End Sub

End Class
End Namespace
