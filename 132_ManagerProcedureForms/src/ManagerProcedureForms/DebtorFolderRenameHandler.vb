' Handles what follows a failed debtor folder rename. It writes name fields back into the debtor
' data set and saves them, and it turns a DebtorFolderRenameException into a warning for the user.
' ShowRenameError picks one of three message builders based on whether both folders exist and on
' the inner exception's exact type or HResult. Each builder derives short folder names and a
' parent path from the exception's two paths. The public methods share only the owner window and
' the logger, and the code needs no call order between them.
Imports System.IO

Namespace ManagerProcedureForms
Public Class DebtorFolderRenameHandler
    ''' <summary>
    ''' Passed to every warning; stays Nothing when the constructor gets no argument.
    ''' </summary>
    Private ReadOnly m_owner As IWin32Window
    Private ReadOnly m_log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DebtorFolderRenameHandler))

    Public Sub New(Optional owner As IWin32Window = Nothing)
        m_owner = owner
    End Sub

    ''' <summary>
    ''' Only non-empty last, first and middle names overwrite row 0, while name is assigned even
    ''' when empty. Any exception is logged and swallowed, not rethrown, including one from an empty
    ''' table or from the update itself.
    ''' </summary>
    Public Sub UpdateDebtorNames(lastName As String, firstName As String, middleName As String, name As String, debtorDS As OBVEVO.Data.DeptorDS)
        Try
            Dim debtorRow As OBVEVO.Data.DeptorDS.DeptorRow = debtorDS.Deptor(0)
            If Not String.IsNullOrEmpty(lastName) Then
                debtorRow.last_name = lastName
            End If
            If Not String.IsNullOrEmpty(firstName) Then
                debtorRow.first_name = firstName
            End If
            If Not String.IsNullOrEmpty(middleName) Then
                debtorRow.middle_name = middleName
            End If
            debtorRow.name = name
            ' Which save method is used depends on a flag computed from the host's contract
            ' number.
            OBVEVO.Data.BO.DeptorBO.Update(debtorDS, OBVEVO.Data.BO.DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
        Catch manager_exp As Exception
            m_log.Error("Произошла ошибка при переименовании должника обратно из-за ошибки переименования папок.", manager_exp)
        End Try
    End Sub

    Public Sub ShowRenameError(e As OBVEVO.Data.DebtorFolderRenameException)
        ' This is tested first, so when both folders are present the inner exception is never
        ' examined.
        If Directory.Exists(e.OldFolderName) AndAlso Directory.Exists(e.NewFolderName) Then
            Dim msg = GetBothFolderExistMessage(e.OldFolderName, e.NewFolderName)
            OBVEVO.Common.Alert.Warning(m_owner, msg)
        ElseIf e.InnerException IsNot Nothing AndAlso e.InnerException.GetType().Equals(GetType(PathTooLongException)) Then
            Dim msg = GetFileNameTooLongMessage(e.OldFolderName, e.NewFolderName)
            OBVEVO.Common.Alert.Warning(m_owner, msg)
        ElseIf e.InnerException IsNot Nothing AndAlso e.InnerException.GetType().Equals(GetType(UnauthorizedAccessException)) Then
            Dim msg = GetAccessFolderTooLongMessage(e.OldFolderName, e.NewFolderName, e.InnerException)
            OBVEVO.Common.Alert.Warning(m_owner, msg)
        ElseIf e.InnerException IsNot Nothing AndAlso e.InnerException.GetType().Equals(GetType(IOException)) Then
            Dim ioEx = CType(e.InnerException, IOException)
            ' The hex literal already has type Integer, and CInt on the next two keeps them
            ' Integer too, so all three compare directly with the signed HResult.
            Dim sharingViolationHCode As Integer = &H80070020
            Dim filePathLongHCode = CInt(&H800700CE)
            Dim accessDeniedHCode = CInt(&H80070005)

            ' Sharing violations and access denials both get the access message with the
            ' IOException text. Return prevents the generic warning at the end of this branch.
            If ioEx.HResult = sharingViolationHCode OrElse ioEx.HResult = accessDeniedHCode Then
                Dim msg = GetAccessFolderTooLongMessage(e.OldFolderName, e.NewFolderName, ioEx)
                OBVEVO.Common.Alert.Warning(m_owner, msg)
                Return
            End If
            If ioEx.HResult = filePathLongHCode Then
                Dim msg = GetFileNameTooLongMessage(e.OldFolderName, e.NewFolderName)
                OBVEVO.Common.Alert.Warning(m_owner, msg)
                Return
            End If

            ' An IOException with any other HResult shows only the wrapper's own message.
            OBVEVO.Common.Alert.Warning(m_owner, e.Message)
        Else
            OBVEVO.Common.Alert.Warning(m_owner, e.Message)
        End If

    End Sub

    ''' <summary>
    ''' Name gives the last path segment, and the parent comes from the old path. For example,
    ''' "D:\Store\Ivanov" yields "Ivanov" and "D:\Store". A root path has no parent, so the old path
    ''' must not be a root.
    ''' </summary>
    Private Function GetBothFolderExistMessage(oldName As String, newName As String) As String
        Dim oldFolderName = New System.IO.DirectoryInfo(oldName).Name
        Dim newFolderName = New System.IO.DirectoryInfo(newName).Name
        Dim parentFolderFullName = New System.IO.DirectoryInfo(oldName).Parent.FullName

        Dim msgBuilder = New System.Text.StringBuilder
        msgBuilder.AppendFormat("Произошла ошибка при переименовании папки должника из ""{0}"" в ""{1}"", так как обе папки присутствуют в папке ""{2}"".", oldFolderName, newFolderName, parentFolderFullName).AppendLine()
        msgBuilder.AppendLine()
        ' The advice shows the full new path, while the first sentence uses short names only.
        msgBuilder.AppendFormat("Попробуйте переименовать или удалить папку ""{0}"", а затем снова попробуйте переименовать должника.", newName)
        Return msgBuilder.ToString()
    End Function

    Private Function GetAccessFolderTooLongMessage(oldName As String, newName As String, ex As Exception) As String
        Dim oldFolderName = New System.IO.DirectoryInfo(oldName).Name
        Dim newFolderName = New System.IO.DirectoryInfo(newName).Name
        Dim parentFolderFullName = New System.IO.DirectoryInfo(oldName).Parent.FullName

        Dim msgBuilder = New System.Text.StringBuilder
        ' Placeholder {0} appears twice, so the access problem is reported against the old
        ' folder's short name.
        msgBuilder.AppendFormat("Произошла ошибка при переименовании папки должника из ""{0}"" в ""{1}"" по пути ""{2}"" из-за ограничений доступа к папке ""{0}"".", oldFolderName, newFolderName, parentFolderFullName).AppendLine()
        msgBuilder.AppendLine()
        msgBuilder.AppendLine("Попробуйте проделать действия предложенные ниже, а затем снова попробуйте переименовать должника:")
        msgBuilder.AppendLine("  1) Закрыть папки файлового хранилища в проводнике Windows;")
        msgBuilder.AppendFormat("  2) Закрыть приложения использующие файлы из папки ""{0}"".", oldName).AppendLine()
        msgBuilder.AppendFormat("  3) Если варианты 1 и 2 не помогли, обратитесь к системному администратору.", oldName).AppendLine()
        msgBuilder.AppendLine()
        msgBuilder.AppendLine("Оригинальный текст ошибки:")
        ' The inner exception's message is added word for word under its own heading.
        msgBuilder.AppendLine(ex.Message)
        Return msgBuilder.ToString()
    End Function

    ''' <summary>
    ''' Used both for PathTooLongException and for the path-too-long HResult. It derives names and
    ''' the parent in the same way as the other builders.
    ''' </summary>
    Private Function GetFileNameTooLongMessage(oldName As String, newName As String) As String
        Dim oldFolderName = New System.IO.DirectoryInfo(oldName).Name
        Dim newFolderName = New System.IO.DirectoryInfo(newName).Name
        Dim parentFolderFullName = New System.IO.DirectoryInfo(oldName).Parent.FullName

        Dim msgBuilder = New System.Text.StringBuilder
        msgBuilder.AppendFormat("Произошла ошибка при переименовании папки должника из ""{0}"" в ""{1}"" по пути ""{2}"", из-за превышения длины пути до конечной папки:", oldFolderName, newFolderName, parentFolderFullName).AppendLine()
        msgBuilder.AppendLine()
        msgBuilder.AppendLine("Попробуйте сменить наименование должника на более короткое или поменяйте путь до файлового хранилища таким образом, чтобы он был меньше 100 символов.")
        Return msgBuilder.ToString()
    End Function

End Class
End Namespace
