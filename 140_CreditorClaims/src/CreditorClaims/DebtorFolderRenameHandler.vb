' Restores a debtor's name after a failed debtor-folder rename, and turns a
' DebtorFolderRenameException into a warning shown over the optional owner window. ShowRenameError
' checks the folders on disk and the exception's inner exception to pick one of three message
' builders, and otherwise shows the exception's own message. UpdateDebtorName writes the first
' Deptor row back through DeptorBO. It only logs its own failures, so the caller gets no signal
' when the name was not restored.
Imports System.IO
Imports System.Text
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
    Public Class DebtorFolderRenameHandler

        ''' <summary>
        ''' Passed to every Alert.Warning call. The constructor accepts Nothing and hands it on
        ''' unchanged.
        ''' </summary>
        Private owner As IWin32Window
        ''' <summary>
        ''' Used only by UpdateDebtorName, which logs errors instead of rethrowing them.
        ''' </summary>
        Private logger As ILog

        Sub New(Optional ByVal ownerWindow As IWin32Window = Nothing)
            logger = LogManager.GetLogger(GetType(DebtorFolderRenameHandler))
            owner = ownerWindow
        End Sub

        ''' <summary>
        ''' Возвращаем должника в предыдущее наименование
        ''' </summary>
        Sub UpdateDebtorName(ByVal lastName As String, ByVal firstName As String, ByVal middleName As String, ByVal name As String, ByVal deptorData As DeptorDS)
            Try
                ' Only row 0 is changed. An empty Deptor table throws here and ends in the Catch
                ' below, so nothing is saved.
                Dim row As DeptorDS.DeptorRow = deptorData.Deptor(0)

                ' A null or empty part keeps the row's current value, so passing Nothing for a
                ' part leaves that part unchanged.
                If Not String.IsNullOrEmpty(lastName) Then
                    row.last_name = lastName
                End If

                If Not String.IsNullOrEmpty(firstName) Then
                    row.first_name = firstName
                End If

                If Not String.IsNullOrEmpty(middleName) Then
                    row.middle_name = middleName
                End If

                ' Unlike the three parts above, name is assigned even when it is empty or Nothing.
                row.name = name
                ' The second argument comes from DeptorBO.NeedUseNewMethod, which is given the
                ' host's contract number, before the dataset is saved.
                DeptorBO.Update(deptorData, DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))

            Catch ex As Exception
                logger.Error("Произошла ошибка при переименовании должника обратно из-за ошибки переименования папок.", ex)
            End Try
        End Sub

        Sub ShowRenameError(ByVal ex As DebtorFolderRenameException)
            ' This check runs first, so when both folders exist this message is shown whatever the
            ' inner exception is.
            If Directory.Exists(ex.OldFolderName) AndAlso Directory.Exists(ex.NewFolderName) Then
                Dim message = GetFilestorageBothOldAndNewFoldersExistsErrorMessage(ex.OldFolderName, ex.NewFolderName)
                Alert.Warning(owner, message)
            ElseIf ex.InnerException IsNot Nothing AndAlso ex.InnerException.[GetType]().Equals(GetType(PathTooLongException)) Then
                Dim message = GetFilestorageCantRenamePathTooLongError(ex.OldFolderName, ex.NewFolderName)
                Alert.Warning(owner, message)
            ElseIf ex.InnerException IsNot Nothing AndAlso ex.InnerException.[GetType]().Equals(GetType(UnauthorizedAccessException)) Then
                Dim message = GetFilestorageDeptorRenameUnauthorizedAccessError(ex.OldFolderName, ex.NewFolderName, ex.InnerException)
                Alert.Warning(owner, message)
            ElseIf ex.InnerException IsNot Nothing AndAlso ex.InnerException.[GetType]().Equals(GetType(IOException)) Then
                ' A plain IOException is sorted by its HResult against the three named constants.
                ' The sharing-violation and access-denied codes reuse the access message, the
                ' file-name-range code reuses the path-too-long message, and any other code shows
                ' ex.Message.
                Dim ioException = CType(ex.InnerException, IOException)
                Dim ERROR_SHARING_VIOLATION As Integer = &H80070020
                Dim ERROR_FILENAME_EXCED_RANGE As Integer = &H800700CE
                Dim ERROR_ACCESS_DENIED As Integer = &H80070005

                If ioException.HResult = ERROR_SHARING_VIOLATION OrElse ioException.HResult = ERROR_ACCESS_DENIED Then
                    Dim message = GetFilestorageDeptorRenameUnauthorizedAccessError(ex.OldFolderName, ex.NewFolderName, ioException)
                    Alert.Warning(owner, message)
                ElseIf ioException.HResult = ERROR_FILENAME_EXCED_RANGE Then
                    Dim message = GetFilestorageCantRenamePathTooLongError(ex.OldFolderName, ex.NewFolderName)
                    Alert.Warning(owner, message)
                Else
                    Alert.Warning(owner, ex.Message)
                End If
            Else
                Alert.Warning(owner, ex.Message)
            End If
        End Sub

        Private Function GetFilestorageBothOldAndNewFoldersExistsErrorMessage(ByVal oldFolderFullName As String, ByVal newFolderFullName As String) As String
            ' Each builder shows only the last path segments plus the old folder's parent. For
            ' D:\Store\DebtorA and D:\Store\DebtorB this gives DebtorA, DebtorB and D:\Store. The
            ' old path must not be a drive root, because Parent is dereferenced.
            Dim oldFolderName = New DirectoryInfo(oldFolderFullName).Name
            Dim newFolderName = New DirectoryInfo(newFolderFullName).Name
            Dim oldFolderParentFullName = New DirectoryInfo(oldFolderFullName).Parent.FullName
            Dim val As New StringBuilder
            val.AppendFormat("Произошла ошибка при переименовании папки должника из ""{0}"" в ""{1}"", так как обе папки присутствуют в папке ""{2}"".", oldFolderName, newFolderName, oldFolderParentFullName).AppendLine()
            val.AppendLine()
            val.AppendFormat("Попробуйте переименовать или удалить папку ""{0}"", а затем снова попробуйте переименовать должника.", newFolderFullName)
            Return val.ToString()
        End Function

        Private Function GetFilestorageDeptorRenameUnauthorizedAccessError(ByVal oldFolderFullName As String, ByVal newFolderFullName As String, ByVal innerException As Exception) As String
            Dim oldFolderName = New DirectoryInfo(oldFolderFullName).Name
            Dim newFolderName = New DirectoryInfo(newFolderFullName).Name
            Dim oldFolderParentFullName = New DirectoryInfo(oldFolderFullName).Parent.FullName
            Dim val As New StringBuilder
            val.AppendFormat("Произошла ошибка при переименовании папки должника из ""{0}"" в ""{1}"" по пути ""{2}"" из-за ограничений доступа к папке ""{0}"".", oldFolderName, newFolderName, oldFolderParentFullName).AppendLine()
            val.AppendLine()
            val.AppendLine("Попробуйте проделать действия предложенные ниже, а затем снова попробуйте переименовать должника:")
            val.AppendLine("  1) Закрыть папки файлового хранилища в проводнике Windows;")
            val.AppendFormat("  2) Закрыть приложения использующие файлы из папки ""{0}"".", oldFolderFullName).AppendLine()
            val.AppendFormat("  3) Если варианты 1 и 2 не помогли, обратитесь к системному администратору.", oldFolderFullName).AppendLine()
            val.AppendLine()
            val.AppendLine("Оригинальный текст ошибки:")
            ' The caught exception's text is appended verbatim after the guidance, so the user
            ' also sees the system's own reason.
            val.AppendLine(innerException.Message)
            Return val.ToString()
        End Function

        Private Function GetFilestorageCantRenamePathTooLongError(ByVal oldFolderFullName As String, ByVal newFolderFullName As String) As String
            Dim oldFolderName = New DirectoryInfo(oldFolderFullName).Name
            Dim newFolderName = New DirectoryInfo(newFolderFullName).Name
            Dim oldFolderParentFullName = New DirectoryInfo(oldFolderFullName).Parent.FullName
            Dim val As New StringBuilder
            val.AppendFormat("Произошла ошибка при переименовании папки должника из ""{0}"" в ""{1}"" по пути ""{2}"", из-за превышения длины пути до конечной папки:", oldFolderName, newFolderName, oldFolderParentFullName).AppendLine()
            val.AppendLine()
            val.AppendLine("Попробуйте сменить наименование должника на более короткое или поменяйте путь до файлового хранилища таким образом, чтобы он был меньше 100 символов.")
            Return val.ToString()
        End Function

    End Class

End Namespace
