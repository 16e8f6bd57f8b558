Namespace OBVEVO.ServiceAdmin
''' <summary>
''' String keys for admin actions. In the code shown, only RunAMA is passed to
''' AdminController.DoCommand. Each value repeats its constant's name. Const values are compiled
''' into the code that uses them, so changing one requires rebuilding every caller.
''' </summary>
Public NotInheritable Class AdminCommands

    ''' <summary> Запуск мастера настройки базы данных</summary>
    Public Const RunWizardDB As String = "RunWizardDB"

    ''' <summary> Обновление базы данных</summary>
    Public Const UpdatedDB As String = "UpdatedDB"

    ''' <summary> Резервное сохранение базы данных </summary>
    Public Const BackupDB As String = "BackupDB"

    ''' <summary> Востановление базы данных </summary>
    Public Const RestoreBackupDB As String = "RestoreBackupDB"

    ''' <summary> Упаковка базы данных </summary>
    Public Const CompactDB As String = "CompactDB"

    ''' <summary> Запуск менеджера лицензий и ключей </summary>
    Public Const RunManagerKeys As String = "RunManagerKeys"


    ''' <summary> Запуск АМ Assistant </summary>
    Public Const RunAMA As String = "RunAMA"

    ''' <summary> Показать или скрыть список пользователей </summary>
    Public Const UserListDB As String = "UserListDB"

    ''' <summary> Изменение пути к главной базе данных  </summary>
    Public Const DialogDBFile As String = "DialogDBFile"

    ''' <summary> Изменение месторасположения папки "Папка обмена сообщениями"  </summary>
    Public Const DialogFMFolder As String = "DialogFMFolder"

    ''' <summary> Сброс настроек  </summary>
    Public Const ResetDefault As String = "ResetDefault"

    ''' <summary> Обновление списка пользователей </summary>
    Public Const Refresh As String = "Refresh"

    ''' <summary> Показать или скрыть список пользователей при подключении к общей базе данных</summary>
    Public Const MoreUserDB As String = "MoreUserDB"

    ''' <summary> Сервисный центр </summary>
    Public Const ServiceCenter As String = "ServiceCenter"

    ''' <summary> Обновление </summary>
    Public Const ServiceUpdate As String = "ServiceUpdate"

    ''' <summary> Перенос данных </summary>
    Public Const MoveData As String = "MoveData"

    ''' <summary> Восстановление Мастер БД </summary>
    Public Const ResetMasterDB As String = "ResetMasterDB"

    ''' <summary> Заполнение данных от собственных юристов </summary>
    Public Const RunFillDataRsitRu As String = "RunFillDataRsitRu"

    ''' <summary> Отправить письмо в службу поддержки для добавления в список ФИО новой юрист компании </summary>
    Public Const MailToSupport As String = "MailToSupport"

    ''' <summary> Влючение формы обслуживания баз данных </summary>
    Public Const OpenFormDBSettings As String = "OpenFormDBSettings"
End Class

End Namespace
