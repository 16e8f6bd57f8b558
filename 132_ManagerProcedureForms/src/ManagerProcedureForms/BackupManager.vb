Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports log4net
Imports OBVEVO.Common
Imports System.Threading
Imports OBVEVO.Data
Imports OBVEVO.Data.CS.PGBackup
Imports OBVEVO.Data.BO

Namespace ManagerProcedureForms
	''' <summary>
	''' Runs one backup or one restore per instance. Each Thread object can be started only once,
	''' and any cancel or failure sets _cancelled, which starts _rollbackThread from Finally.
	''' </summary>
	Public Class BackupManager
		''' <summary>
		''' Событие. Происходит при изменении состояния процесса
		''' </summary>
		Public Event Change As ProcedureEventHandler
		''' <summary>
		''' Ошибка при выполнении процесса
		''' </summary>
		Public LastException As Exception
		''' <summary>
		''' Поток работы с резервными копиями
		''' </summary>
		Public _backupThread As New Threading.Thread(AddressOf Backup)
		Public _restoreThread As New Threading.Thread(AddressOf RestoreBackup)
		''' <summary>
		''' Файл для записи ошибок связанных с блокироваными и удаляемыми файлами
		''' </summary>
		''' <remarks></remarks>
		Public _errorLogPath As String = String.Empty
		''' <summary>
		''' Файл находится в блокировке
		''' </summary>
		''' <remarks></remarks>
		Public _hasError As Boolean = False

		Private _createCopyBeforeRestore As Boolean
		Private _includeBankCardNums As Boolean
		Private _deleteDocumentFolders As Boolean
		Private _restoreAll As Boolean
		Private _archivePath As String
		Private _baseFolder As String = String.Empty
		Private _totalSize, _filesSize, _databaseSize As Long
		''' <summary>
		''' Количество файлов(для восстановления)
		''' </summary>
		''' <remarks></remarks>
		Private _entryCount As Integer = 0
		Private _filesToArchive As New ArrayList
		Private _progress As New ProcessStartArgs
		Private _log As ILog = log4net.LogManager.GetLogger("Backup")
		Private _dumpPath As String = Path.Combine(Path.GetTempPath(), Settings.Instance.PgBackupDumpName)
		''' <summary>
		''' Комментарий архива, которым отмечаются архивы программы
		''' </summary>
		Private Const CodePageComment As String = "win1251"
		''' <summary>
		''' Процесс находится в паузе
		''' </summary>
		Private _paused As Boolean = False
		''' <summary>
		''' Процесс был прерван
		''' </summary>
		Private _cancelled As Boolean = False
		''' <summary>
		''' Текущий поток процесса
		''' </summary>
		''' <remarks></remarks>
		Private _currentThread As Threading.Thread
		Private _rollbackThread As New System.Threading.Thread(AddressOf RollbackRestore)
		''' <summary>
		''' Коллекция файлов которые нужно удалить при отмене восстановления
		''' </summary>
		''' <remarks></remarks>
		Private _createdFiles As New ArrayList
		''' <summary>
		''' Коллекция папок и файлов которые переименовали для того чтобы избежать перезаписывания
		''' </summary>
		''' <remarks></remarks>
		Private _renamedObjects As New ArrayList
		''' <summary>
		''' Shared by all instances. As an AutoResetEvent, a Set with no waiter stays signalled, so
		''' the next WaitOne returns at once.
		''' </summary>
		Private Shared _pauseEvent As EventWaitHandle = New AutoResetEvent(False)

		''' <summary>
		''' Создает резервную копию
		''' </summary>
		''' <param name="includeBankCardNums">Включать в архив номера банковских карт</param>
		''' <remarks></remarks>
		Sub New(ByVal includeBankCardNums As Boolean, ByVal archivePath As String)
			_includeBankCardNums = includeBankCardNums
			_archivePath = archivePath
		End Sub

		''' <summary>
		''' Восстановление из резервной копии
		''' </summary>
		''' <param name="createCopy">Создать резервную копию</param>
		''' <remarks></remarks>
		Sub New(ByVal createCopy As Boolean, ByVal deleteDocumentFolders As Boolean, ByVal restoreAll As Boolean, ByVal archivePath As String)
			_createCopyBeforeRestore = createCopy
			_deleteDocumentFolders = deleteDocumentFolders
			_restoreAll = restoreAll
			_archivePath = archivePath
		End Sub

		''' <summary>
		''' Прерывает процесс
		''' </summary>
		''' <remarks></remarks>
		Public Sub ConfirmCancel()
			' While the question is open, _paused makes the worker block at its next pause check.
			' Set then releases it whatever the answer is.
			_paused = True
			_cancelled = Alert.YesNo(Nothing, "Вы действительно хотите прервать процесс?")
			_paused = False
			_pauseEvent.Set()
		End Sub

		''' <summary>
		''' Восстановление из резервной копии
		''' </summary>
		''' <remarks></remarks>
		Private Sub RestoreBackup()
			Try
				' DefaultCodePage is a static library setting for the whole process. Entry names
				' are written and read as 1251 during the run, and Finally puts 866 back.
				ZipStrings.CodePage = 1251
				LastException = Nothing
				_currentThread = _restoreThread
				_cancelled = False
				_createdFiles.Clear()
				' Used as the wrap point for the cycling bar while files are listed or sized.
				_progress.Attempts = 1000 'Максимальное кол-во удаляемых папок
				_progress.Completed = True
				_progress.ExitCode = 1
				_log.Info(String.Format("Начинаем восстановление резервной копии из {0}", _archivePath))
				RaiseProgress()

				If _createCopyBeforeRestore Then
					_progress.CommandLine = "Создаем копию текущей базы"
					CreateCopyCurrentBase()
					If _cancelled Then Return
				End If

				'Получаем список текущих файлов базы данных
				CreateCopyDatabase()
				If _cancelled Then Return
				'Создаем переменные с кол-вом доступных на диске мегабайт
				GetSizeForRestoreBackup()
				If _cancelled Then Return
				'Проверяем не превышены ли пути в архиве
				CheckPathArchive()
				If _cancelled Then Return

				'Проверяем должно хватить места на дисках(база и метафайлы и дамп)
				If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
					' On one drive, the database and the files must fit together. For example, 300
					' MB of files plus a 200 MB database need 500 MB free.
					If System.IO.Path.GetPathRoot(Settings.Instance.AConnectedFMRoot) = System.IO.Path.GetPathRoot(Settings.Instance.AConnectedDBPath) Then
						Dim intSizeRequired As Long = _filesSize + _databaseSize
						If intSizeRequired > Util.GetFreeSpace(System.IO.Path.GetPathRoot(Settings.Instance.AConnectedDBPath)) Then 'Если на диске бд и метафайлы мало места
							_cancelled = True
							' 1048576 bytes per MB. For example, 524288000 bytes are shown as
							' 500.00.
							Dim intSizeRequiredMB As Double = (intSizeRequired / 1048576)
							Alert.Warning(Nothing, "Извините, но свободное место на диске отсутствует. Резервная копия не может быть создана." & vbCrLf & "Для создания резервной копии необходимо " & intSizeRequiredMB.ToString("0.00") & "Мб, освободите место на диске и повторите попытку.")
							_cancelled = True : Return
						End If
					Else 'Разные диски
						'Проверяем наличие 2х мест на дисках
						If _filesSize > Util.GetFreeSpace(System.IO.Path.GetPathRoot(Settings.Instance.AConnectedFMRoot)) Then 'Если на диске Метафайлов мало места
							_cancelled = True
							Dim intSizeRequiredMB As Double = (_filesSize / 1048576)
							Alert.Warning(Nothing, "Извините, но свободное место на диске " & System.IO.Path.GetPathRoot(Settings.Instance.AConnectedFMRoot) & " отсутствует. Резервная копия не может быть создана." & vbCrLf & "Для создания резервной копии необходимо " & intSizeRequiredMB.ToString("0.00") & "Мб, освободите место на диске и повторите попытку.")
							_cancelled = True : Return
						End If

						If _databaseSize > Util.GetFreeSpace(System.IO.Path.GetPathRoot(Settings.Instance.AConnectedDBPath)) Then 'Если на диске Базы данных мало места
							_cancelled = True
							Dim intSizeRequiredMB As Double = (_databaseSize / 1048576)
							Alert.Warning(Nothing, "Извините, но свободное место на диске " & System.IO.Path.GetPathRoot(Settings.Instance.AConnectedDBPath) & " отсутствует. Резервная копия не может быть создана." & vbCrLf & "Для создания резервной копии необходимо " & intSizeRequiredMB.ToString("0.00") & "Мб, освободите место на диске и повторите попытку.")
							_cancelled = True : Return
						End If
					End If
				Else 'DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL
					'Проверяем наличие на диске достаточного места для восстановления из резервной копии
					If _filesSize > Util.GetFreeSpace(System.IO.Path.GetPathRoot(Settings.Instance.AConnectedFMRoot)) Then 'Если на диске Метафайлов мало места
						_cancelled = True
						Dim intSizeRequiredMB As Double = (_filesSize / 1048576)
						Alert.Warning(Nothing, "Извините, но свободное место на диске " & System.IO.Path.GetPathRoot(Settings.Instance.AConnectedFMRoot) & " отсутствует. Резервная копия не может быть создана." & vbCrLf & "Для создания резервной копии необходимо " & intSizeRequiredMB.ToString("0.00") & "Мб, освободите место на диске и повторите попытку.")
						_cancelled = True : Return
					End If
				End If

				If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL Then
					Try
						PgUtilsWorker.CheckPostgresServerAndUtilVersions(DB.g_Connection, Path.Combine(Settings.Instance.PgUtilsDir, "pg_restore.exe"))
					Catch ex As FileNotFoundException
						Throw New FileNotFoundException("Файл утилиты восстановления из резервной копии pg_restore не был найден в папке pg_utils", ex)
					Catch ex As BOException
						Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", ex)
					Catch ex As ServerVersionMismatchException
						_log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
						_log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(DB.g_Connection))
						_log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetRestoreUtilVersion())
						Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты восстановления из резервной копии pg_restore, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
						_progress.ExitCode = 2
						_progress.CommandLine = "Восстановление закончено"
						_progress.Timeout = 0
						_progress.StartMode = ProcessStage.ErrorProcess
						RaiseProgress()
						_cancelled = True
						Return
					End Try
				End If

				_progress.ExitCode = 1
				RaiseProgress()

				'Переименовываем текущие папки менеджеров и шаблонов документов
				DeleteDirectByConfig()
				If _cancelled Then Return
				_progress.ExitCode = 2
				RaiseProgress()

				If _deleteDocumentFolders Then
					'Удаляем папки с шабонами документов
					DeleteFolderForDocumentTypes()
				End If

				_progress.ExitCode = 3
				RaiseProgress()

				'Разархивация файлов
				_log.Info(String.Format("Начинаем сохранение данных в {0}", Settings.Instance.AConnectedFMRoot))
				UnpackingFiles()
				If _cancelled Then Return

				If Settings.Instance.DBConnectionType = "PG" Then
					_progress.ExitCode = 4
					_progress.CommandLine = "Восстановление базы данных из дампа"
					RaiseProgress()
					Try
						' The dump exists only after UnpackingFiles has extracted it into the dump
						' folder. A failure is rethrown so the outer Catch sets _cancelled and
						' rollback runs.
						PgUtilsWorker.RestoreFromBackup(_dumpPath)
					Catch ex As Exception
						Alert.Warning(Nothing, ex.Message)
						Throw
					End Try
				End If
				' Access has no dump step, so its remaining step numbers are one lower than for
				' PostgreSQL.
				If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
					_progress.ExitCode = 4
				Else
					_progress.ExitCode = 5
				End If
				_progress.Completed = False

				RaiseProgress()

				'Удаляем временные папки
				DeleteFoldersTemp()
				If _cancelled Then Return

				If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
					_progress.ExitCode = 5
				Else
					_progress.ExitCode = 6
				End If
				_progress.CommandLine = "Восстановление закончено"
				_progress.Timeout = 0
				_progress.StartMode = ProcessStage.EndProcess
				RaiseProgress()
			Catch ex As UnauthorizedAccessException
				WriteErrorsInSeparateFile(ex)
				ErrorRestoreBackup(ex)
			Catch ex As IOException
				WriteErrorsInSeparateFile(ex)
				ErrorRestoreBackup(ex)
			Catch ex As Exception
				ErrorRestoreBackup(ex)
			Finally
				' Removes the dump in every outcome. _dumpPath may have been switched to ".bak"
				' during unpacking.
				If File.Exists(_dumpPath) Then File.Delete(_dumpPath)
				ZipStrings.CodePage = 866
				_restoreThread.Interrupt()
				_hasError = False
				' Every error path sets _cancelled, so created files are removed and renamed
				' folders moved back on a separate thread.
				If _cancelled Then _rollbackThread.Start()
			End Try
		End Sub

		''' <summary>
		''' Записывает ошибки в файл (обычно перед этим идет исключение на то, что файл занят другим процессом)
		''' </summary>
		''' <param name="ex"></param>
		''' <remarks></remarks>
		Private Sub WriteErrorsInSeparateFile(ByVal ex As Exception)
			_hasError = True
			_errorLogPath = Path.GetTempFileName()
			Using log As New StreamWriter(_errorLogPath)
				log.WriteLine(ex.Message)
				log.Close()
			End Using
		End Sub

		''' <summary>
		''' Проинформировать пользоваться об ошибки
		''' </summary>
		''' <param name="ex"></param>
		''' <remarks></remarks>
		Private Sub ErrorRestoreBackup(ByVal ex As Exception)
			LastException = ex
			_log.Error(String.Format("Произошла ошибка при восстановление базы данных из резервной копии: {0}", LastException.Message), LastException)
			_progress.CommandLine = "Резервное копирование закончено"
			_progress.Attempts = 0
			_progress.StartMode = ProcessStage.ErrorProcess
			RaiseProgress()
			_cancelled = True
		End Sub

		''' <summary>
		''' Делает резервную копию базы данных
		''' </summary>
		''' <remarks></remarks>
		Private Sub Backup()
			Try
				ZipStrings.CodePage = 1251
				LastException = Nothing
				_currentThread = _backupThread
				_cancelled = False
				_createdFiles.Clear()
				_progress.Attempts = 1000 'Максимальное кол-во удаляемых папок
				_progress.Completed = True
				_progress.ExitCode = 0
				RaiseProgress()

				If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL Then
					_progress.CommandLine = "Выгрузка дампа базы PostgreSQL"
					RaiseProgress()
					Try
						PgUtilsWorker.CheckPostgresServerAndUtilVersions(DB.g_Connection, Path.Combine(Settings.Instance.PgUtilsDir, "pg_dump.exe"))
					Catch ex As FileNotFoundException
						Throw New FileNotFoundException("Файл утилиты резервного копирования pg_dump не был найден в папке pg_utils", ex)
					Catch ex As BOException
						Throw New BOException("Произошла ошибка при получении версии сервера базы данных PostgreSQL", ex)
					Catch ex As ServerVersionMismatchException
						_log.InfoFormat("Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования")
						_log.InfoFormat("Версия сервера: {0}", PgUtilsWorker.GetDbServerVersion(DB.g_Connection))
						_log.InfoFormat("Версия утилиты: {0}", PgUtilsWorker.GetBackupUtilVersion())
						Alert.Warning(Nothing, "Версия сервера базы данных PostgreSQL выше чем версия утилиты резервного копирования pg_dump, скачайте утилиту с официального сайта PostgreSQL и скопируйте в папку pg_utils по пути, где установлен Помощник Арбитражного Управляющего")
						_progress.ExitCode = 2
						_progress.CommandLine = "Резервное копирование закончено"
						_progress.Timeout = 0
						_progress.StartMode = ProcessStage.ErrorProcess
						RaiseProgress()
						_cancelled = True
						Return
					End Try

					' The dump is written before listing, because AddDumpToZip reads its length.
					PgUtilsWorker.MakeBackup(_dumpPath)
				End If
				'Создаем список файлов базы данных
				CreateCopyDatabase()

				If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL Then
					AddDumpToZip()
				End If
				If _cancelled Then Return
				' _totalSize is the uncompressed size of everything listed, used as the space
				' bound. For example, 1610612736 bytes are shown as 1536.00 MB.
				If _totalSize > Util.GetFreeSpace(Path.GetPathRoot(_archivePath)) Then
					_cancelled = True
					Dim mbSizeBase As Double = (_totalSize / 1048576)
					Alert.Warning(Nothing, "Извините, но свободное место на диске отсутствует. Резервная копия не может быть создана." & vbCrLf & "Для создания резервной копии необходимо " & mbSizeBase.ToString("0.00") & "Мб, освободите место на диске и повторите попытку.")
					Return
				End If
				_progress.ExitCode = 1
				RaiseProgress()

				' The check is made after the dump and listing but before the connection closes.
				' The connection is closed so the Access file is not held open while it is zipped.
				If LegacyBO.GetActiveUserCount() > 1 Then
					Alert.Warning(Nothing, "Создание резервной копии невозможно: база используется пользователями.")
					_cancelled = True
					Return
				End If

				DB.CloseDatabaseConnection()

				'Создаем архив
				CreateZip()
				If _cancelled Then Return

				_progress.ExitCode = 2
				_progress.CommandLine = "Резервное копирование закончено"
				_progress.Timeout = 0
				_progress.StartMode = ProcessStage.EndProcess
				RaiseProgress()
			Catch ex As Exception
				LastException = ex
				_log.Error(LastException.Message, LastException)
				_progress.CommandLine = "Резервное копирование закончено"
				_progress.Attempts = 0
				_progress.StartMode = ProcessStage.ErrorProcess
				RaiseProgress()
				_cancelled = True
			Finally
				If File.Exists(_dumpPath) Then File.Delete(_dumpPath)
				ZipStrings.CodePage = 866
				_backupThread.Interrupt()
				If _cancelled Then _rollbackThread.Start()
			End Try
		End Sub

		''' <summary>
		''' Восстановление(при прерывании процесс)
		''' </summary>
		''' <remarks></remarks>
		Private Sub RollbackRestore()
			Try
				_progress.Completed = False
				_progress.Attempts = _createdFiles.Count
				_progress.Timeout = _createdFiles.Count

				'Удаляем файлы с диска
				For Each deleteObjectZip As String In _createdFiles
					' The step of -1 makes the bar count down from _createdFiles.Count.
					DeleteFilesTriedFmDisk(deleteObjectZip, -1)
				Next

				_progress.Attempts = _renamedObjects.Count
				'Переименовываем обратно папки и файлы
				For Each RenameObject As FileMapping In _renamedObjects
					_progress.CommandLine = "Переименование файлов:" & System.IO.Path.GetFileName(RenameObject._relativePath)
					' Restarts the rename countdown from the number of renamed objects.
					_progress.Timeout = _progress.Attempts - _createdFiles.IndexOf(RenameObject)
					RaiseProgress()
					If System.IO.Directory.Exists(RenameObject._relativePath) Or System.IO.File.Exists(RenameObject._relativePath) Then
						If System.IO.Directory.Exists(RenameObject._relativePath) Then
							' Unpacking may have recreated the original folder, which must go
							' before the move back.
							If System.IO.Directory.Exists(RenameObject._root) Then DeleteFilesTriedFmDisk(RenameObject._root, -1)
							Dim dirInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(RenameObject._relativePath)
							dirInfo.MoveTo(RenameObject._root)
						End If
					End If
					If System.IO.File.Exists(RenameObject._relativePath) Then
						Dim fileInfo As System.IO.FileInfo = New System.IO.FileInfo(RenameObject._relativePath)
						fileInfo.MoveTo(RenameObject._root)
					End If
				Next

				_progress.Completed = True
				_progress.StartMode = ProcessStage.CancelProcess
				_progress.Attempts = 0
				_progress.CommandLine = ""
				RaiseProgress()
			Catch ex As Exception
				_hasError = True
				LastException = ex
				_progress.Completed = True
				_progress.StartMode = ProcessStage.CancelProcess

				_log.Error(ex.Message, ex)
				RaiseProgress()
			Finally
				_rollbackThread.Interrupt()
			End Try
		End Sub

		''' <summary>
		''' Делает копию текущей базы
		''' </summary>
		''' <remarks></remarks>
		Private Sub CreateCopyCurrentBase()
			Dim fmRoot As String = Settings.Instance.AConnectedFMRoot
			' Produces "ama_bak_yyyyMMdd_HHmmss_before_restore" in the FM root.
			Dim copyName = String.Format("ama_bak_{0:yyyyMMdd}_{1:HHmmss}_before_restore", Now, Now)
			Dim zipPath As String = IO.Path.ChangeExtension(IO.Path.Combine(fmRoot, copyName), ".zip")
			Using fs As FileStream = File.Create(zipPath)
				Using zs As New ZipOutputStream(fs)
					'Копируем базу
					Dim dbTempPath As String = IO.Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".mdb")
					Try
						If _paused Then _pauseEvent.WaitOne() 'Пауза
						If _cancelled Then Return 'Отменяем выполнение процесса
						zs.SetLevel(9)
						zs.SetComment(CodePageComment)
						Dim entryName As String = Path.GetFileName(Settings.Instance.AConnectedDBPath)
						' Zipping from a temporary copy keeps the stream off the database file
						' itself.
						File.Copy(Settings.Instance.AConnectedDBPath, dbTempPath)
						Dim newEntry As New ZipEntry(entryName)
						zs.PutNextEntry(newEntry)

						Dim buffer(4095) As Byte
						Using FstreamRead As FileStream = File.OpenRead(dbTempPath)
							Dim sizeRead As Integer
							Do
								sizeRead = FstreamRead.Read(buffer, 0, buffer.Length)
								If (sizeRead > 0) Then
									zs.Write(buffer, 0, sizeRead)
								End If
							Loop While sizeRead > 0
						End Using
						zs.CloseEntry()

					Finally
						File.Delete(dbTempPath)
						zs.Finish()
						zs.Close()
					End Try
				End Using
			End Using
			' The finished zip is copied under the .amb extension and the zip is removed.
			Dim ambPath = IO.Path.ChangeExtension(zipPath, ".amb")
			File.Copy(zipPath, ambPath, True)
			File.Delete(zipPath)
		End Sub

		''' <summary>
		''' Создает список файлов базы данных
		''' </summary>
		''' <remarks></remarks>
		Private Sub CreateCopyDatabase()
			_filesToArchive.Clear()

			'Получаем файлы базы данных
			If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
				'Получаем папку к базе данных
				_baseFolder = Path.GetDirectoryName(Settings.Instance.AConnectedDBPath) + "\"
				'Помещаем в коллекцию
				_filesToArchive.Add(New FileMapping(_baseFolder, Settings.Instance.AConnectedDBPath.Replace(_baseFolder, "")))
				'Подсчитываем размер файлов
				_totalSize += New FileInfo(Settings.Instance.AConnectedDBPath).Length
			End If

			'Получаем файлы шаблонов документов
			_baseFolder = Path.GetDirectoryName(Settings.Instance.UserTemplateFolder(True)) + "\"
			' _baseFolder is the parent of each source folder, so entries keep that folder's own
			' name as their first segment.
			_filesToArchive.AddRange(GetListFilesForZip(Settings.Instance.UserTemplateFolder(True)))

			If _includeBankCardNums Then
				'Находим остальные файлы (если включили пункт Включать в архив номера банковских карт)
				For Each rowManager As ManagerDS.ManagerRow In ManagerBO.GetAll(Nothing).Manager
					If _paused Then _pauseEvent.WaitOne() 'Процесс на паузе
					If _cancelled Then Return 'Процесс прервали
					Dim strManagerFolderPath As String = FileStorageBO.GetManagerFolderPath(rowManager.manager_id, Nothing)
					_baseFolder = Path.GetDirectoryName(strManagerFolderPath) + "\"
					_filesToArchive.AddRange(GetListFilesForZip(strManagerFolderPath))
				Next
			End If
		End Sub

		''' <summary>
		''' Получает список файлов для добавления в zip архив
		''' </summary>
		''' <param name="itemPath">Папка файлов</param>
		''' <returns>Возвращает список</returns>
		''' <remarks></remarks>
		Private Function GetListFilesForZip(ByVal itemPath As String) As IList
			If _cancelled Then
				Return New ArrayList
			End If

			' The total count is unknown while listing, so the bar wraps at Attempts and works as
			' an activity indicator.
			If _progress.Timeout = _progress.Attempts Then _progress.Timeout = 0

			_progress.Timeout += 1
			_progress.CommandLine = "Получение списка файлов: " & System.IO.Path.GetFileName(itemPath)
			RaiseProgress()

			Dim localList As New ArrayList
			If Directory.Exists(itemPath) Then 'Папка
				'Получаем файлы из папки
				For Each filePath As String In Directory.GetFiles(itemPath)
					If _cancelled Then Return New ArrayList
					localList.AddRange(GetListFilesForZip(filePath))
				Next
				'Получаем папки из папки
				For Each dir As String In Directory.GetDirectories(itemPath)
					If _cancelled Then Return New ArrayList
					localList.AddRange(GetListFilesForZip(dir))
				Next
				'Помещаем в коллекцию
				itemPath = itemPath.Replace(_baseFolder, "")
				' Folders are added after their contents, with a trailing "/" marking them as
				' folders.
				localList.Add(New FileMapping(_baseFolder, itemPath + "/"))
				Return localList
			ElseIf File.Exists(itemPath) Then 'Файл
				'Подсчитываем размер файлов
				Dim fInfo As FileInfo = New FileInfo(itemPath)
				_totalSize += fInfo.Length
				'Помещаем в коллекцию
				itemPath = itemPath.Replace(_baseFolder, "")
				localList.Add(New FileMapping(_baseFolder, itemPath))
				Return localList
			End If
			Return localList
		End Function

		''' <summary>
		''' Добавляет дамп к коллекции файлов для архивации
		''' </summary>
		''' <remarks></remarks>
		Private Sub AddDumpToZip()
			_baseFolder = Path.GetDirectoryName(_dumpPath) + "\"
			' The dump is stored under its bare file name at the archive root.
			_filesToArchive.Add(New FileMapping(_baseFolder, _dumpPath.Replace(_baseFolder, "")))
			_totalSize += New FileInfo(_dumpPath).Length
		End Sub

		''' <summary>
		''' Переименовываем текущие папки менеджеров и шаблонов документов
		''' </summary>
		''' <remarks></remarks>
		Private Sub DeleteDirectByConfig()
			Dim strError As String
			strError = String.Empty
			Dim lstDeleteObjectZip As New ArrayList
			Try
				_renamedObjects.Clear()
				' Counts the template folder plus one folder per manager.
				_progress.Attempts = 1 'Максимальное кол-во удаляемых папок
				'Если включили пункт Включать в архив номера банковских карт, тогда прибавляем еще менеджеров
				If _includeBankCardNums Then
					_progress.Attempts += ManagerBO.GetAll(Nothing).Manager.Count
					For Each rowManager As ManagerDS.ManagerRow In ManagerBO.GetAll(Nothing).Manager
						If _cancelled Then Return ' Если процесс был прерван
						Dim strManagerFolderPath As String = FileStorageBO.GetManagerFolderPath(rowManager.manager_id, Nothing)
						lstDeleteObjectZip.Add(strManagerFolderPath)
					Next
				End If
				lstDeleteObjectZip.Add(Settings.Instance.UserTemplateFolder(True))
				'Генерируем имя для переименовывания старой папки
				Dim strPlusName As String = GetExistNameFiles(lstDeleteObjectZip)
				'Пробегаем коллекцию объектов удаления для переименовывания (таким образом если возникнет ошибка,
				'можно будет восстановить файлы и назад вернуть папки(Которые мы переименовали))
				If LegacyBO.GetActiveUserCount() > 1 Then
					Alert.Warning(Nothing, "Создание резервной копии невозможно: база используется пользователями.")
					_cancelled = True
					Return
				End If
				DB.CloseDatabaseConnection()
				System.GC.Collect()
				For Each deleteObjectZip As String In lstDeleteObjectZip
					If _cancelled Then Return 'Процесс прервали
					If Directory.Exists(deleteObjectZip) Then
						Dim dirInfo As DirectoryInfo = New DirectoryInfo(deleteObjectZip)
						_progress.CommandLine = "Переименование файла:" & Path.GetFileName(deleteObjectZip)
						strError = deleteObjectZip & " (Копия " & strPlusName & ")"
						If Directory.Exists(deleteObjectZip) Then dirInfo.MoveTo(strError)
						' This FileMapping holds the original path in _root and the renamed path
						' in _relativePath. RollbackRestore moves _relativePath back to _root, and
						' DeleteFoldersTemp uses the same pair to find the renamed copies.
						_renamedObjects.Add(New FileMapping(deleteObjectZip, strError))
						_progress.Timeout = lstDeleteObjectZip.IndexOf(deleteObjectZip)
						RaiseProgress()
					End If
					If File.Exists(deleteObjectZip) Then
						Dim fileInfo As FileInfo = New FileInfo(deleteObjectZip)
						_progress.CommandLine = "Переименование файла:" & Path.GetFileName(deleteObjectZip)
						strError = deleteObjectZip & " (Копия " & strPlusName & ")"
						If File.Exists(deleteObjectZip) Then fileInfo.MoveTo(strError)
						_renamedObjects.Add(New FileMapping(deleteObjectZip, strError))
						_progress.Timeout = lstDeleteObjectZip.IndexOf(deleteObjectZip)
						RaiseProgress()
					End If
				Next
			Catch ex As Exception
				_log.Error(ex.Message, ex)
				' If the last target path exists, the move happened, so cancelling lets rollback
				' undo it. Otherwise the exception reaches RestoreBackup, which also rolls back.
				If Directory.Exists(strError) Or File.Exists(strError) Then
					_cancelled = True
				Else
					Throw New System.Exception("Невозможно получить доступ к файлу или папке: " & strError.Remove(strError.Length - 4, 4))
				End If
			End Try
		End Sub

		''' <summary>
		''' Пробегаем коллекцию объектов по удаления, создаем строку которая не сортествует
		''' </summary>
		''' <param name="objectPaths">Объекты удаления</param>
		''' <returns>Возвращаем некоторую строку, которая не сортествует</returns>
		''' <remarks></remarks>
		Private Function GetExistNameFiles(ByVal objectPaths As ArrayList) As String
			' Takes the highest free suffix over all paths. If "X (Копия 1)" and "X (Копия 2)"
			' exist and other paths have none, the result is "3".
			Dim iPlusName As Integer = 1
			Dim iPlusNameMax As Integer = 1

			For Each deleteObjectZip As String In objectPaths
				'Создаем имя необходимое
				Dim strPlusName As String = deleteObjectZip & " (Копия " & iPlusName.ToString & ")"
				While File.Exists(strPlusName) Or Directory.Exists(strPlusName)
					iPlusName += 1
					strPlusName = deleteObjectZip & " (Копия " & iPlusName.ToString & ")"
				End While
				If iPlusName > iPlusNameMax Then iPlusNameMax = iPlusName
				iPlusName = 1
			Next
			Return iPlusNameMax.ToString
		End Function

		''' <summary>
		''' Удаляем папки с шабонами документов
		''' </summary>
		''' <remarks></remarks>
		Private Sub DeleteFolderForDocumentTypes()
			For Each dir As String In Directory.GetDirectories(Settings.Instance.AConnectedFMRoot)
				Dim directoryInfo As DirectoryInfo = New DirectoryInfo(dir)
				Dim arrayDirectoryInfo As String() = directoryInfo.Name.Split(" "c)
				' Matches folder names of exactly three space-separated words that start with
				' "Документы". Only their contents are removed, and this is not recorded for
				' rollback.
				If arrayDirectoryInfo.Length = 3 Then
					If arrayDirectoryInfo(0).Equals("Документы") Then
						DeleteAllFilesAndFoldersFromFolders(dir)
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' Удаляем временные папки
		''' </summary>
		''' <remarks></remarks>
		Private Sub DeleteFoldersTemp()
			' Each call creates a new temp log, and _errorLogPath points to it. A failed item is
			' logged and skipped, and the loop goes on.
			_errorLogPath = System.IO.Path.GetTempFileName()
			Dim log As New StreamWriter(_errorLogPath)

			Dim strDeleteObject As String = String.Empty
			Try
				For Each deleteObjectAddZip As FileMapping In _filesToArchive
					Try
						If _paused Then _pauseEvent.WaitOne() 'Процесс на паузе
						If _cancelled Then Return 'Процесс прервали

						strDeleteObject = deleteObjectAddZip.GetFullPath()
						'Заменияем наименование папки на то которое было
						For Each renameObjectAddZip As FileMapping In _renamedObjects
							' Entries listed before the rename still point at the old location.
							' Mapping their prefix onto the renamed path makes this loop delete
							' the renamed old copies, not the freshly restored files.
							If strDeleteObject.StartsWith(renameObjectAddZip._root) Then
								strDeleteObject = strDeleteObject.Replace(renameObjectAddZip._root, renameObjectAddZip._relativePath)
							End If
						Next
						_progress.Attempts = _filesToArchive.Count
						_progress.Timeout = _filesToArchive.IndexOf(deleteObjectAddZip)

						If strDeleteObject.EndsWith("/") Then strDeleteObject = strDeleteObject.Remove(strDeleteObject.Length - 1, 1)
						_progress.CommandLine = "Удаление временных файлов: " & System.IO.Path.GetFileName(strDeleteObject)

						If Directory.Exists(strDeleteObject) Then
							DeleteAllFilesAndFoldersFromFolders(strDeleteObject)
							Directory.Delete(strDeleteObject)
						End If
						If File.Exists(strDeleteObject) Then
							' The restored Access database is unpacked to the same path as the
							' listed original, so deleting it here would remove the restored
							' database.
							If Not strDeleteObject = Settings.Instance.AConnectedDBPath Then
								DeleteFiles(strDeleteObject)
							End If
						End If
						RaiseProgress()
					Catch ex As Exception
						log.WriteLine("Не удалось удалить временный(ую) файл(папку) " & strDeleteObject)
						log.WriteLine("Рекомендуем удалить вручную.")
						_hasError = True
						_progress.StartMode = ProcessStage.WarningProcess
						RaiseProgress()
						_log.Error(ex.Message, ex)
					End Try
				Next
			Finally
				log.Close()

			End Try

		End Sub

		''' <summary>
		''' Рекурсия для удаления данных из папок(обязательно игнорируем файл бд)
		''' </summary>
		''' <param name="folderPath">Папка из которой удаляем</param>
		''' <remarks></remarks>
		Private Sub DeleteAllFilesAndFoldersFromFolders(ByVal folderPath As String)
			' Names are read before any deletion, so removing items does not disturb the listing.
			Dim localFiles As String() = Directory.GetFiles(folderPath)
			Dim localDirectories As String() = Directory.GetDirectories(folderPath)
			For Each item As String In localFiles
				DeleteFiles(item)
			Next
			For Each folder As String In localDirectories
				DeleteAllFilesAndFoldersFromFolders(folder)
				Directory.Delete(folder)
			Next
		End Sub

		''' <summary>
		''' Удаление файла с диска
		''' </summary>
		''' <param name="filePath">Путь к файлу</param>
		''' <remarks></remarks>
		Private Sub DeleteFiles(ByVal filePath As String)
			If File.Exists(filePath) Then
				If filePath <> Settings.Instance.AConnectedDBPath Then
					' Clearing attributes lets File.Delete remove read-only files, which it
					' otherwise refuses.
					File.SetAttributes(filePath, FileAttributes.Normal)
					File.Delete(filePath)
				End If
			End If
		End Sub

		''' <summary>
		''' Удаляет папки из диска(если не получиться удалить сразу, вызовется исключение для дальнейшей обработки)
		''' </summary>
		''' <param name="targetPath"></param>
		''' <param name="progressStep"></param>
		''' <remarks></remarks>
		Private Sub DeleteFilesTriedFmDisk(ByVal targetPath As String, ByVal progressStep As Integer)
			If Directory.Exists(targetPath) Then
				Dim deleteObjectZip As String = targetPath
				If deleteObjectZip.EndsWith("/") Then deleteObjectZip = deleteObjectZip.Remove(deleteObjectZip.Length - 1, 1)
				For Each filePath As String In Directory.GetFiles(deleteObjectZip)
					_progress.CommandLine = "Удаление: " & System.IO.Path.GetFileName(filePath)
					_progress.Timeout += progressStep
					File.Delete(filePath)
					RaiseProgress()
				Next
				For Each folder As String In Directory.GetDirectories(deleteObjectZip)
					DeleteFilesTriedFmDisk(folder, progressStep)
				Next
				_progress.CommandLine = "Удаление: " & System.IO.Path.GetFileName(deleteObjectZip)
				_progress.Timeout += progressStep
				Directory.Delete(targetPath)
				RaiseProgress()
			End If
			If File.Exists(targetPath) Then
				_progress.CommandLine = "Удаление: " & System.IO.Path.GetFileName(targetPath)
				_progress.Timeout += progressStep
				File.Delete(targetPath)
				RaiseProgress()
			End If
		End Sub

		''' <summary>
		''' Проверяем не превышены ли пути в архиве
		''' </summary>
		''' <remarks></remarks>
		Private Sub CheckPathArchive()
			Try
				Using MyZIPFile As ZipFile = New ZipFile(_archivePath)
					'Пробегаем все файлы в архиве
					For Each ze As ZipEntry In MyZIPFile
						'Получаем только файлы (Папки будут не учитываться)
						If Not ze.IsDirectory Then
							'Считаем полное имя файла без ссылки
							Dim fileInfoDirectoryName As String = Path.GetFileName(ze.Name)
							'Проверяем полное имя файла в архиве не привышает должный размер (Если имя файла больше 255 тогда оно не поместиться на диске)
							If fileInfoDirectoryName.Length > 255 Then
								_cancelled = True 'Указываем что произошла ошибка тем самым отменяем дальнейшее восстановление
								Alert.Warning(Nothing, "В архиве имеется файл, путь до которого содержит более 255 символов, дальнейшая распаковка невозможна.")
								Return 'Выходим из процедуры
							End If
							'Считаем путь до файла, дальше проверяем файловая система не может оперировать путем длинее 255 символов
							Dim fileInfoDirectory = Path.Combine(Settings.Instance.AConnectedFMRoot, ze.Name)
							'Проверяем полное имя файла в архиве не привышает должный размер (Если имя файла больше 255 тогда оно не поместиться на диске)
							If fileInfoDirectory.Length > 255 Then
								_cancelled = True 'Указываем что произошла ошибка тем самым отменяем дальнейшее восстановление
								Alert.Warning(Nothing, "В архиве имеется файл, путь до которого содержит более 255 символов, дальнейшая распаковка невозможна.")
								Return 'Выходим из процедуры
							End If
						End If
					Next
				End Using
			Catch ex As Exception
				ErrorRestoreBackup(ex)
			End Try
		End Sub

		''' <summary>
		''' Разархивация файлов
		''' </summary>
		''' <remarks></remarks>
		Private Sub UnpackingFiles()
			Dim zipInputStreamEntry As ZipInputStream = Nothing
			Dim isTargetEntry As Boolean = False
			Try
				zipInputStreamEntry = New ZipInputStream(File.OpenRead(_archivePath))
				Dim deflateEntry As ZipEntry = zipInputStreamEntry.GetNextEntry()
				Dim i As Integer = 1

				While Not deflateEntry Is Nothing
					Dim entryName As String = deflateEntry.Name
					If entryName.EndsWith("/") Then entryName = entryName.Remove(entryName.Length - 1, 1)
					entryName = ReplaceBracket(entryName)
					_progress.CommandLine = "Разархивация (" & i.ToString & " из " & _entryCount.ToString & "): " & System.IO.Path.GetFileName(entryName)
					_progress.Timeout = 0
					_progress.Attempts = GetMaximumProgressBarSimple(deflateEntry.Size)

					RaiseProgress()
					Dim strFolderDelete As String = Settings.Instance.AConnectedFMRoot
					If Settings.Instance.DBConnectionType = "MA" Then
						If System.IO.Path.GetFileName(entryName).ToLower = System.IO.Path.GetFileName(Settings.Instance.AConnectedDBPath) Then
							strFolderDelete = System.IO.Path.GetDirectoryName(Settings.Instance.AConnectedDBPath)
							isTargetEntry = True
						End If
					End If
					' Only an entry named "ama_*" with a .backup or .bak extension goes to the
					' dump folder. Switching _dumpPath to .bak makes the later pg_restore call and
					' the Finally delete use the extracted file.
					If Settings.Instance.DBConnectionType = "PG" Then
						If System.IO.Path.GetFileName(entryName).ToLower.StartsWith("ama_") Then
							If System.IO.Path.GetExtension(entryName) = ".backup" OrElse System.IO.Path.GetExtension(entryName) = ".bak" Then
								If System.IO.Path.GetExtension(entryName) = ".bak" Then
									_dumpPath = _dumpPath.Replace(".backup", ".bak")
								End If
								strFolderDelete = System.IO.Path.GetDirectoryName(_dumpPath)
								isTargetEntry = True
							End If
						End If
					End If

					'Если папка шаблоны документов
					If System.IO.Path.GetDirectoryName(entryName).ToLower.IndexOf("Шаблоны документов".ToLower) <> -1 Then
						strFolderDelete = Settings.Instance.AConnectedFMRoot
						isTargetEntry = True
					End If

					' Without _restoreAll, only the database, the dump and template entries are
					' extracted, and all other entries are skipped.
					If isTargetEntry Or _restoreAll Then
						If isTargetEntry Then isTargetEntry = False ' False В любом случае для последующих проверок
						Dim targetPath As String = GetEntryTargetPath(strFolderDelete, entryName)
						If deflateEntry.IsDirectory Then
							Directory.CreateDirectory(targetPath)
							_createdFiles.Add(targetPath)
						Else
							Dim streamWriter As FileStream = Nothing
							Try
								' The path is recorded before the file is created, so a partly
								' written file is still removed by rollback.
								_createdFiles.Add(targetPath)
								If Not Directory.Exists(Path.GetDirectoryName(targetPath)) Then
									Directory.CreateDirectory(Path.GetDirectoryName(targetPath))
									_createdFiles.Add(Path.GetDirectoryName(targetPath))
								End If
								streamWriter = File.Create(targetPath)
								' An entry reporting size 0 becomes an empty file without any
								' read.
								If deflateEntry.Size > 0 Then
									Dim num As Long = 0
									Dim lengInt As Integer = 1048576
									' VB takes the upper bound, so this buffer holds 1,048,577
									' bytes.
									Dim buffer(lengInt) As Byte
									Dim read As Boolean = True
									While read
										_progress.Timeout = GetMaximumProgressBarSimple(num, deflateEntry.Size)
										' ZipInputStream returns 0 at the end of the current
										' entry, not the end of the archive.
										lengInt = zipInputStreamEntry.Read(buffer, 0, buffer.Length)
										If lengInt > 0 Then
											streamWriter.Write(buffer, 0, lengInt)
										Else
											read = False
										End If
										RaiseProgress()
										num += lengInt
										If _paused Then _pauseEvent.WaitOne() 'Процесс на паузе
										' Leaves a partial file. Finally closes it and rollback
										' deletes it through _createdFiles.
										If _cancelled Then Return 'Процесс прервали
									End While
								End If
							Finally
								streamWriter.Close()
							End Try
						End If
					End If
					deflateEntry = zipInputStreamEntry.GetNextEntry()
					i += 1
				End While
			Finally
				' Closing the ZipInputStream also closes the FileStream opened above.
				zipInputStreamEntry.Close()
			End Try
		End Sub

		''' <summary>
		''' Возвращает путь для элемента архива внутри папки назначения
		''' </summary>
		''' <param name="baseFolder">Папка назначения</param>
		''' <param name="entryName">Имя элемента архива</param>
		''' <returns>Путь к элементу в папке назначения</returns>
		''' <remarks></remarks>
		Private Function GetEntryTargetPath(ByVal baseFolder As String, ByVal entryName As String) As String
			' Entry names that resolve outside baseFolder, such as ones starting with "..\", raise
			' IOException, so nothing is written beyond the target folder.
			Dim combinedPath As String = Path.Combine(baseFolder, entryName)
			' An empty baseFolder is checked against the current directory.
			Dim fullBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
			' The trailing separator stops a sibling such as "C:\Data2" from passing as inside
			' "C:\Data". The second test allows the folder itself.
			If Not fullBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then fullBase &= Path.DirectorySeparatorChar
			Dim fullTarget As String = Path.GetFullPath(combinedPath)
			If Not fullTarget.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase) AndAlso
				Not String.Equals(fullTarget & Path.DirectorySeparatorChar, fullBase, StringComparison.OrdinalIgnoreCase) Then
				Throw New IOException("Недопустимый путь файла в архиве: " & entryName)
			End If
			Return combinedPath
		End Function

		''' <summary>
		''' Проверяем отвечает ли архив за хранение комментария для формирования архива
		''' </summary>
		''' <param name="archivePath">Путь в котором на диске содержится архив</param>
		''' <returns>Возвращаем True если это наш архив иначе False</returns>
		''' <remarks></remarks>
		Private Function IsAmaCodePage(ByVal archivePath As String) As Boolean
			' CreateZip and CreateCopyCurrentBase always set this comment, so any archive without
			' it is treated as foreign.
			Dim zf As New ZipFile(archivePath)
			If zf.ZipFileComment = CodePageComment Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Создаем переменные с кол-вом доступных на диске мегабайт
		''' </summary>
		''' <remarks></remarks>
		Private Sub GetSizeForRestoreBackup()
			_entryCount = 0
			Dim zipFileGetLength As ZipInputStream = Nothing
			Dim dumpName As String = System.IO.Path.GetFileNameWithoutExtension(_dumpPath)
			Dim dumpBackupName As String = dumpName + ".backup"
			Dim dumpBakName As String = dumpName + ".bak"
			Try
				'Архивы без нашего комментария читаем в кодировке 866
				If Not IsAmaCodePage(_archivePath) Then ZipStrings.CodePage = 866
				zipFileGetLength = New ZipInputStream(File.OpenRead(_archivePath))
				'Пробегаем все файлы в архиве
				Dim deflateEntry As ZipEntry = zipFileGetLength.GetNextEntry()
				While Not deflateEntry Is Nothing
					If _paused Then _pauseEvent.WaitOne() 'Процесс на паузе
					If _cancelled Then Return 'Процесс прервали
					_entryCount = _entryCount + 1
					Dim entryName As String = deflateEntry.Name
					If entryName.EndsWith("/") Then entryName = entryName.Remove(entryName.Length - 1, 1)
					entryName = ReplaceBracket(entryName)
					_progress.CommandLine = "Расчет размера файлов: " & System.IO.Path.GetFileName(entryName)
					If _progress.Timeout = _progress.Attempts Then _progress.Timeout = 0
					_progress.Timeout = _progress.Timeout + 1
					RaiseProgress()
					'Подсчитываем размер базы данных (или дампа) и остальных файлов
					Dim strFileName As String = System.IO.Path.GetFileName(entryName).ToLower
					If strFileName = System.IO.Path.GetFileName(Settings.Instance.AConnectedDBPath) AndAlso DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.MSAccess Then
						_databaseSize = _databaseSize + deflateEntry.Size
					ElseIf strFileName = dumpBackupName OrElse strFileName = dumpBakName Then
						If DB.GetConnectionType(DB.g_Connection) = DB.DBConnectionType.PostgreSQL Then
							_databaseSize = _databaseSize + deflateEntry.Size
						Else
							_filesSize = _filesSize + deflateEntry.Size
						End If
					Else
						_filesSize = _filesSize + deflateEntry.Size
					End If
					deflateEntry = zipFileGetLength.GetNextEntry()
				End While
			Finally
				zipFileGetLength.Close()
			End Try

			'Базы данных нет в архиве
			If _databaseSize = 0 Then
				' _databaseSize grows only for the Access database file or the dump entry.
				' Anything else leaves it at zero and stops the restore.
				Alert.Warning(Nothing, "Восстановление из резервной копии невозможно: базы данных нет в архиве.")
				_log.Error("Произошла ошибка при восстановление базы данных из резервной копии: базы данных нет в архиве.")
				_cancelled = True
			End If
		End Sub

		''' <summary>
		''' Заменяем угловые скобки на кавычки «»
		''' </summary>
		''' <param name="entryName"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function ReplaceBracket(ByVal entryName As String) As String
			' "<" and ">" are not allowed in Windows file names. For example, "Дело <А>.doc"
			' becomes "Дело «А».doc".
			Return entryName.Replace("<", "«").Replace(">", "»")
		End Function

		''' <summary>
		''' Создаем архив
		''' </summary>
		''' <remarks></remarks>
		Private Sub CreateZip()
			' FileMode.Create truncates any existing archive at _archivePath.
			Using ZipCreate As New ZipOutputStream(System.IO.File.Open(_archivePath, System.IO.FileMode.Create))
				Try
					If _paused Then _pauseEvent.WaitOne() 'Процесс на паузе
					If _cancelled Then Return 'Процесс прервали

					ZipCreate.SetLevel(9)
					ZipCreate.SetComment(CodePageComment)

					For Each itemListFileDase As FileMapping In _filesToArchive
						If _paused Then _pauseEvent.WaitOne() 'Процесс на паузе
						If _cancelled Then Return 'Процесс прервали
						Dim entryName As String = itemListFileDase._relativePath

						' The slash is stripped for display only. DirSearch still receives the
						' name with "/".
						If entryName.EndsWith("/") Then entryName = entryName.Remove(entryName.Length - 1, 1)
						_progress.CommandLine = "Архивация (" & (_filesToArchive.IndexOf(itemListFileDase) + 1).ToString & " из " & _filesToArchive.Count.ToString & "): " & System.IO.Path.GetFileName(entryName)
						_progress.Timeout = 0
						_progress.Attempts = 0
						RaiseProgress()
						DirSearch(ZipCreate, itemListFileDase)
					Next
				Finally
					ZipCreate.Finish()
					ZipCreate.Close()
				End Try
			End Using

		End Sub

		''' <summary>
		''' Рекурсия для создания архива
		''' </summary>
		''' <param name="zipStream"></param>
		''' <param name="item"></param>
		''' <remarks></remarks>
		Private Function DirSearch(ByVal zipStream As ZipOutputStream, ByVal item As FileMapping) As Boolean
			Dim strCompleteFilePath As String = item._root + item._relativePath
			Select Case True
				Case IO.Directory.Exists(strCompleteFilePath)
					' A name ending in "/" makes SharpZipLib store a directory entry.
					Dim zpEntyFolder As New ZipEntry(item._relativePath) With {.DateTime = DateTime.Now}
					zipStream.PutNextEntry(zpEntyFolder)
				Case IO.File.Exists(strCompleteFilePath)
					Dim buffer(1048576) As Byte
					Using source As FileStream = IO.File.OpenRead(strCompleteFilePath)
						Try
							' Size is known up front, so it goes into the entry header.
							Dim zipEntry As New ZipEntry(item._relativePath) With {.DateTime = DateTime.Now, .Size = source.Length}
							zipStream.PutNextEntry(zipEntry)
							Dim sizeRead As Integer
							Dim read As Boolean = True
							While read
								If _paused Then _pauseEvent.WaitOne() 'Процесс на паузе
								If _cancelled Then
									' CloseEntry compares the declared Size with the bytes
									' written. Shrinking Size to the current position lets a
									' truncated entry close without a size-mismatch exception.
									zipEntry.Size = source.Position
									zipStream.CloseEntry()
									Return False
								End If
								sizeRead = source.Read(buffer, 0, buffer.Length)
								If sizeRead > 0 Then
									zipStream.Write(buffer, 0, sizeRead)
									' Position and maximum go through the same scaling, so both
									' stay in one unit.
									_progress.Timeout = GetMaximumProgressBarSimple(source.Position, source.Length)
									_progress.Attempts = GetMaximumProgressBarSimple(source.Length)
									RaiseProgress()
								Else
									read = False
								End If
							End While
						Catch ex As Exception
							' A file that cannot be read cancels the whole backup, and rollback
							' follows.
							Alert.Error("Невозможно сжать файл " & strCompleteFilePath & vbNewLine & "Возможно файл используеться другим приложением.", ex, Nothing)
							_cancelled = True
							Return False
						Finally
							source.Flush()
							source.Close()
						End Try
					End Using
			End Select

			Return True
		End Function

		''' <summary>
		''' Создаем число для прогресбара
		''' </summary>
		''' <param name="number">Переменная текущего значения прогресбара</param>
		''' <param name="maximum">Максимальное значение</param>
		''' <returns>Возвращаем обновленное значение прогресс бара</returns>
		''' <remarks></remarks>
		Private Function GetMaximumProgressBarSimple(ByVal number As Long, ByVal maximum As Long) As Integer
			Dim numberProgressBar As Integer
			Dim parsedMaximum As Integer
			' If maximum fits in Integer, bytes are used as they are. Otherwise the value is
			' scaled to percent. For example, maximum 3,000,000,000 and number 1,500,000,000 give
			' 1,500,000,000 / 30,000,000 = 50.
			If Integer.TryParse(CStr(maximum), parsedMaximum) Then
				numberProgressBar = CInt(number)
			Else
				numberProgressBar = CInt(number / (maximum / 100))
			End If
			Return numberProgressBar
		End Function

		''' <summary>
		''' Формируем значение в прогресс баре (решение для больших чисел)
		''' </summary>
		''' <param name="number">Полный размер копируемого файла в байтах</param>
		''' <returns>Возвращаем длину полосы прогресса</returns>
		''' <remarks></remarks>
		Private Function GetMaximumProgressBarSimple(ByVal number As Long) As Integer
			Dim numberProgressBar As Integer
			Dim numberProgressBarByte As Integer
			' Pairs with the two-argument overload. The bar maximum is the byte size when it fits
			' in Integer, otherwise 100, which matches the percent scaling.
			If Integer.TryParse(CStr(number), numberProgressBar) Then
				numberProgressBarByte = numberProgressBar
			Else
				numberProgressBarByte = 100
			End If

			Return numberProgressBarByte
		End Function

		''' <summary>
		''' Вызвать событие
		''' </summary>
		''' <remarks></remarks>
		Protected Sub RaiseProgress()
			' Raised on the worker thread, so Windows Forms handlers must marshal to the UI thread
			' before touching controls.
			RaiseEvent Change(Me, _progress)
		End Sub

		''' <summary>
		''' Элемент из коллекции
		''' </summary>
		''' <remarks></remarks>
		Private Class FileMapping

			''' <summary>
			''' Возвращаем полный путь
			''' </summary>
			''' <returns></returns>
			''' <remarks></remarks>
			Public Function GetFullPath() As String
				Return System.IO.Path.Combine(_root, Me._relativePath)
			End Function

			Public Sub New(ByVal root As String, ByVal relativePath As String)
				_root = root
				Me._relativePath = relativePath
			End Sub
			''' <summary>
			''' Корневая папка
			''' </summary>
			''' <remarks></remarks>
			Public _root As String
			''' <summary>
			''' Только название папки или файла или последние 2 папки
			''' </summary>
			''' <remarks></remarks>
			Public _relativePath As String
		End Class
	End Class
End Namespace
