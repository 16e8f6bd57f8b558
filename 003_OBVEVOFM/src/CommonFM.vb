' Copies a generated document into the storage folder kept for a bankruptcy procedure, after
' asking the user where to save it, and then opens the copy. CopyFileToStorage picks a subfolder
' from the document's group and id and passes it to SelectFileName. SelectFileName builds the
' procedure folder path through FileStorageBO, creates the folder if needed and shows a save
' dialog. The module also holds a file-name check and a helper that joins the manager folder with
' the procedure folder name.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Public Module CommonFM

#Region "Строковый тип"

    ''' <summary>
    ''' A new two-element array is built on every read, so a caller that changes the returned array
    ''' does not affect later calls.
    ''' </summary>
    Public ReadOnly Property InvalidLastFileNameChars() As Char()
        Get
            Return New Char() {CChar(" "), CChar(".")}
        End Get
    End Property

    Public Function IsValidFileName(ByVal filename As String) As Boolean
        Dim InvalidFilenamechars As Char() = New Char() {CChar("\"), CChar("/"), CChar(":"), _
                                                         CChar("*"), CChar("?"), CChar(""""), _
                                                         CChar("<"), CChar(">"), CChar("|")}
        ' Если имя файла содержит запрещенные символы или заканчивается пробелом или точкой - плохое имя.
        If filename.IndexOfAny(InvalidFilenamechars) >= 0 Or _
            filename.LastIndexOfAny(InvalidLastFileNameChars) = filename.Length - 1 Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "Папка хранения файлов"
    ''' <summary>
    ''' Получает полный путь папки хранения процедуры по имени должника.
    ''' </summary>
    ''' <param name="ManagerID">Идентификатор арбитражного управляющего.</param>
    ''' <param name="DeptorName">Имя должника.</param>
    ''' <param name="ProcedureID">Идентифкатор процедуры.</param>
    ''' <returns>Путь папки хранения процедуры.</returns>
    Public Function GetProcFolderPathByNameDeptor(ByVal ManagerID As Guid, ByVal DeptorName As String, ByVal ProcedureID As Guid) As String
        Dim ManagerFolder As String = FileStorageBO.GetManagerFolderPath(ManagerID, Nothing)
        Dim ProcedureFolder As String = FileStorageBO.CombineProcedureFolderName(DeptorName, ProcedureID, Nothing)
        ' The manager folder is the root, and the debtor- and procedure-based folder name is
        ' nested inside it.
        Return Path.Combine(ManagerFolder, ProcedureFolder)
    End Function

#End Region

#Region "Общие утилиты для необходимости сохранения файла"

    ''' <summary>
    ''' Проверяет является ли данный документ отчет АУ
    ''' </summary>
    ''' <param name="document_id">Идентификатор документа</param>
    Public ReadOnly Property IsReportAU(ByVal document_id As Guid) As Boolean
        Get
            ' The id's numeric form from Util.ConvertGuidToLong is matched against a fixed list,
            ' so any id not listed counts as a non-report.
            Select Case Util.ConvertGuidToLong(document_id)
                Case 50, 54, 76, 107, 108, 109, 186, 187, 207, 208, 221, 429, 430, 433, 434, 435, 436, 444, 461
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Документ - реестр требований кредиторов
    ''' </summary>
    ''' <param name="document_id">Идентификатор документа</param>
    ''' <returns>true - да, документ - реестр, false нет</returns>
    Public ReadOnly Property IsCreditorsRegistry(ByVal document_id As Guid) As Boolean
        Get
            ' Only ids 37 and 166 count as a registry. Here that sends the document to the
            ' creditors' meetings subfolder even when it has no group row.
            Select Case Util.ConvertGuidToLong(document_id)
                Case 37, 166
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Процедура выбирает имя файла для сохранения и сохраняет файл
    ''' </summary>
    ''' <param name="ManagerID">Идентификатор арбитражного управляющего.</param>
    ''' <param name="ProcedureID">Идентификатор процедуры.</param>
    ''' <param name="DeptorID">Идентификатор должника.</param>
    ''' <param name="DocumentID">Идентификатор документа.</param>
    ''' <param name="DefaultName">Шаблон по умолчанию.</param>
    ''' <param name="SourceFileName">Файл, который надо сохранить в папку хранения</param>
    ''' <param name="Extension">Расширение (по умолчанию doc)</param>
    ''' <returns>Всегда true</returns>
    Public Function CopyFileToStorage( _
        ByVal ManagerID As Guid, _
        ByVal ProcedureID As Guid, _
        ByVal DeptorID As Guid, _
        ByVal DocumentID As Guid, _
        ByVal SourceFileName As String, _
        ByVal DefaultName As String, _
        Optional ByVal Extension As String = "doc") As Boolean

        ' Like every other exit, this returns True after the warning, so callers cannot tell from
        ' the result whether a copy took place.
        If Not File.Exists(SourceFileName) Then
            Alert.Warning(Nothing, "Не могу найти файл " & SourceFileName & ".")
            Return True
        End If

        Dim FileName As String = Nothing

        Dim ManProcID As Guid = ManagerProcedureBO.GetManProcID(ManagerID, ProcedureID, DeptorID, Nothing)

        Dim subFolder As String = String.Empty

        ' This can be Nothing. Each group check below tests for that before reading
        ' documentgroup_id.
        Dim resDGV As DocumentGroupValuesDS.DocumentGroupValuesRow = DocumentGroupValuesBO.GetRowByDocumentId(DocumentID)

        ' Документ из раздела 'Собрание кредиторов'. Комитет кредиторов.
        If Not (resDGV Is Nothing) AndAlso _
            DocumentGroupBO.DocumentsOnCommCreditors.Contains(resDGV.documentgroup_id) Then
            subFolder = "Комитет кредиторов"
        End If
        ' Документ из раздела 'Собрание кредиторов'. Собрание работников.
        If Not (resDGV Is Nothing) AndAlso _
            DocumentGroupBO.DocumentsOnWorkerCreditors.Contains(resDGV.documentgroup_id) Then
            subFolder = "Собрания работников"
        End If

        ' Документ из раздела 'Собрание кредиторов'. Собрания кредиторов.
        If Not (resDGV Is Nothing) AndAlso _
           (DocumentGroupBO.DocumentOnAssembly.Contains(resDGV.documentgroup_id) OrElse _
            DocumentGroupBO.DocumentsOnBuildings.Contains(resDGV.documentgroup_id)) OrElse _
            IsCreditorsRegistry(DocumentID) Then

            subFolder = "Собрания кредиторов"
        End If

        ' Если документ является отчетом АУ, сохраняем его в подпаку Отчеты
        If IsReportAU(DocumentID) Then
            subFolder = "Отчеты"
        End If

        ' FileName is filled ByRef only when the user confirms the dialog. On cancel the method
        ' stops without copying.
        If Not SelectFileName(ManagerID, _
            ProcedureID, _
            DeptorID, _
            DocumentID, _
            DefaultName, _
            FileName, _
            subFolder, _
            Extension) Then
            Return True
        End If

        Try
            ' Overwrite is allowed, so a file the user picked that already exists is replaced.
            File.Copy(SourceFileName, FileName, True)
        Catch ex As PathTooLongException
            Alert.Warning(Nothing, "Не удается скопировать документ." & ControlChars.CrLf & _
                          "Указано неправильное или слишком длинное имя файла. Задайте другое имя.")
            Return True
        Catch ex As Exception
            Alert.Warning(Nothing, "Ошибка при сохранении файла." & ControlChars.CrLf & _
                          "Возможно перезаписываемый файл используется другим приложением.")
            Return True
        End Try

        ' The stored copy is opened, not the source file, so the user sees the file at its final
        ' location.
        OpenFile(FileName)

        Return True

    End Function

    Private Sub OpenFile(ByVal FileName As String)
        Try
            WinAPIWrapper.ShellExecute(FileName)
        Catch ex As Exception
            Alert.Warning(Nothing, "Ошибка при открытии файла:" & ControlChars.CrLf & ex.Message)
        End Try
    End Sub

    Public Function SelectFileName( _
    ByVal ManagerID As Guid, _
    ByVal ProcedureID As Guid, _
    ByVal DeptorID As Guid, _
    ByVal DocumentID As Guid, _
    ByVal DefaultName As String, _
    ByRef FileName As String, _
    ByVal subFolder As String, _
    Optional ByVal Extension As String = "doc") As Boolean

        Using dlg As New SaveFileDialog()
        dlg.DefaultExt = Extension
        ' With the default extension this gives the filter "Файл doc |*.doc".
        dlg.Filter = String.Format("Файл {0} |*.{0}", Extension)

        Dim ProcedureFolder As String = FileStorageBO.GetProcedureFolderPath(ManagerID, DeptorID, ProcedureID, Nothing)

        If Not String.IsNullOrEmpty(subFolder) Then
            ProcedureFolder = Path.Combine(ProcedureFolder, subFolder)
        End If

        ' Создаем папку для хранения процедуры, если она ещё не создана
        If Not Directory.Exists(ProcedureFolder) Then
            Directory.CreateDirectory(ProcedureFolder)
        End If

        dlg.InitialDirectory = ProcedureFolder

        If DefaultName = String.Empty Then
            ' Получаем имя документа из базы Документ
            Dim dDoc As DocumentDS = DocumentBO.GetById(DocumentID)
            ' If no document row is found, DefaultName stays empty and the suggested name becomes
            ' just ".doc".
            If dDoc.Document.Count > 0 Then
                DefaultName = dDoc.Document(0).name
            End If
        End If

        ' The extension is appended before ChangeExtension. A name such as "a.b" becomes "a.b.doc"
        ' and keeps its ".b", instead of having ".b" replaced.
        DefaultName = String.Format("{0}.{1}", DefaultName.Trim(), Extension)
        dlg.FileName = Path.ChangeExtension(DefaultName, Extension)

        Dim result As DialogResult = dlg.ShowDialog
        If result = DialogResult.OK Then
            FileName = dlg.FileName
            ' If the chosen name has no extension, the requested one is added. For example,
            ' "Отчет" becomes "Отчет.doc".
            If String.IsNullOrEmpty(Path.GetExtension(FileName)) Then
                FileName = String.Format("{0}.{1}", FileName.Trim(), Extension)
            End If
            Return True
        Else
            Return False
        End If
        End Using
    End Function

#End Region

End Module
