' Manages the photo files of one record in a procedure. The constructor picks a working folder:
' for a real id it is a subfolder of the procedure's photo folder named by that id, and for
' Guid.Empty it is a wiped temp folder whose files CommitNewItem later moves under the new
' record's id. Additions and deletions are recorded in two pending lists. Commit physically
' removes the queued deletions, and Rollback removes the copied-in files and re-reads the folder.
' photoData holds bare file names by position and backs the count, name, path, open and preview
' methods. Shared helpers copy photo folders between procedures, remove an item's folder and
' compare photo size with free disk space.
Option Explicit On

Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports System.Data
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class PhotoBO
    ''' <summary>
    ''' Shared log from OptimizationLog; GetById writes a warning to it on every call.
    ''' </summary>
    Private Shared log As log4net.ILog = OBVEVO.Common.OptimizationLog.Log

    ''' <summary>
    ''' Per-instance logger for access and lookup errors.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger(GetType(PhotoBO))

    'Путь к папке с файлами проекта
    Private sRootFolder As String
    'Путь к папке на файловом сервере
    Private sRootFolderKM As String

    ''' <summary>
    ''' FillFiles compares the first 8 characters of a name against this prefix, which works only
    ''' because "preview-" is exactly 8 characters long; changing the text means changing that
    ''' literal too.
    ''' </summary>
    Protected Const PR_EXT As String = "preview-"

    ''' <summary>
    ''' Full paths of files copied in since the last Commit or Rollback; Rollback deletes them and
    ''' their previews.
    ''' </summary>
    Private opAddPhoto As New ArrayList
    ''' <summary>
    ''' Full paths queued by DeletePhotoByName; the files stay on disk until Commit deletes them and
    ''' their previews.
    ''' </summary>
    Private opDeletePhoto As New ArrayList

    ''' <summary>
    ''' Returns the procedure folder plus "Фотографии", creating that folder on demand, so every
    ''' caller gets an existing directory as a side effect.
    ''' </summary>
    Protected Shared Function GetPath(ByVal managerId As Guid, ByVal debtorId As Guid, ByVal procedureId As Guid) As String
        'Получаем путь к папке с файлами процедуры процедуры
        Dim fp = BO.FileStorageBO.GetProcedureFolderPath(managerId, debtorId, procedureId, Nothing)
        'Получим путь к папке с фотографиями
        Dim PhotoPath = IO.Path.Combine(fp, "Фотографии")
        'Если папки нет, то создаем
        If Not Directory.Exists(PhotoPath) Then Directory.CreateDirectory(PhotoPath)
        Return PhotoPath
    End Function

    ''' <summary>
    ''' Returns Nothing for Guid.Empty; only the parent photo folder is created here, never the item
    ''' subfolder.
    ''' </summary>
    Protected Shared Function GetItemPath(ByVal manager_id As Guid, ByVal dp_id As Guid, ByVal pr_id As Guid, ByVal item_id As Guid) As String
        If item_id <> Guid.Empty Then
            Return IO.Path.Combine(GetPath(manager_id, dp_id, pr_id), item_id.ToString)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' DeleteItemListPhoto compares a BOException message with this exact text and silently ignores
    ''' only that case.
    ''' </summary>
    Public Const MsgFolderRec As String = "Folder in recycle"

    Public ReadOnly Property RootFolder() As String
        Get
            Return sRootFolder
        End Get
    End Property

    Public ReadOnly Property RootFolderKM() As String
        Get
            Return sRootFolderKM
        End Get
    End Property

    ''' <summary>
    ''' Set only when the constructor gets Guid.Empty, to the procedure's photo folder;
    ''' CommitNewItem appends the record id to it.
    ''' </summary>
    Private contractStorePath As String

    Public Sub New(ByVal id As Guid, ByVal manprocId As Guid)
        Try
            ' Only the first ManagerProcedure row is used; a BOException from the lookup is logged
            ' and rethrown, so no instance is built.
            Dim mp As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manprocId).ManagerProcedure(0)
            sRootFolder = GetPath(mp.manager_id, mp.deptor_id, mp.procedure_id)
            sRootFolderKM = sRootFolder
        Catch ex As BOException
            logger.Error(ex)
            Throw
        End Try
        ' A new, unsaved record works in TempFolder\temp, which is deleted recursively if present
        ' so files left by an earlier unsaved record are not listed.
        If (id = Guid.Empty) Then
            contractStorePath = sRootFolder
            If Not Directory.Exists(contractStorePath) Then
                Directory.CreateDirectory(contractStorePath)
            End If
            sRootFolder = Settings.Instance.TempFolder
            sRootFolder = Path.Combine(sRootFolder, "temp")
            If Not Directory.Exists(sRootFolder) Then
                Directory.CreateDirectory(sRootFolder)
            Else
                Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(sRootFolder)
                Dim allowDeleteTempDir As Boolean = True
                Try
                    If di.Exists Then
                        di.Delete(True)
                    End If
                Catch ex As UnauthorizedAccessException
                    ' When the wipe is refused, the folder is not recreated and FillFiles lists
                    ' whatever is still in it.
                    allowDeleteTempDir = False
                    logger.Error("Ошибка доступа к временной директории", ex)
                End Try
                If allowDeleteTempDir Then
                    Directory.CreateDirectory(sRootFolder)
                End If
            End If
        Else
            ' An existing record works in a subfolder named by its id, for example
            ' ...\Фотографии\<id>.
            sRootFolder = Path.Combine(sRootFolder, id.ToString())
            If Not Directory.Exists(sRootFolder) Then
                Directory.CreateDirectory(sRootFolder)
            End If
        End If

        ' The list is built here and again on Rollback; otherwise only the Add and Delete
        ' methods keep photoData in step with the disk.
        FillFiles()
    End Sub

    ''' <summary>
    ''' Bare file names without folder; the integer ids used by GetItemNameById, GetFilePath,
    ''' ShowById and GetById are positions here, so removing a name shifts every later index down by
    ''' one.
    ''' </summary>
    Private photoData As New ArrayList

    ''' <summary>
    ''' Appends to photoData without clearing it, so callers other than the constructor must clear
    ''' first, as Rollback does.
    ''' </summary>
    Private Sub FillFiles()

        Dim dir As DirectoryInfo = New DirectoryInfo(sRootFolder)

        Dim files() As FileInfo = dir.GetFiles()

        Dim file As FileInfo
        For Each file In files
            ' .bnd files are never listed as photos.
            If Not Path.GetExtension(file.Name) = ".bnd" Then
                ' Names not longer than the prefix cannot be previews and would make Substring(0,
                ' 8) throw if shorter, so they are added directly; "a.jpg" is listed,
                ' "preview-a.jpeg" is skipped.
                If file.Name.Length > PR_EXT.Length Then
                    If file.Name.Substring(0, 8) <> PR_EXT Then
                        photoData.Add(file.Name)
                    End If
                Else
                    photoData.Add(file.Name)
                End If
            End If
        Next
    End Sub

    Public Function GetItemsCount() As Integer
        Return photoData.Count
    End Function

    ''' <summary>
    ''' Returns "" instead of throwing for an index outside the list.
    ''' </summary>
    Public Function GetItemNameById(ByVal id As Integer) As String
        If id >= 0 AndAlso id < photoData.Count Then
            Return CStr(photoData(id))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Queued deletions are simply dropped because those files were never touched. Copied-in files
    ''' are deleted, then the name list is rebuilt from disk. The Exists check is needed because
    ''' DeleteNewFiles may have removed an emptied folder.
    ''' </summary>
    Public Sub Rollback()
        opDeletePhoto.Clear()
        DeleteNewFiles(opAddPhoto)
        opAddPhoto.Clear()
        photoData.Clear()
        If Directory.Exists(sRootFolder) Then FillFiles()
    End Sub

    ''' <summary>
    ''' Added files are already in place, so only the deletion queue needs physical work; both
    ''' queues are emptied afterwards.
    ''' </summary>
    Public Sub Commit()
        DeleteNewFiles(opDeletePhoto)
        opDeletePhoto.Clear()
        opAddPhoto.Clear()
    End Sub

    ''' <summary>
    ''' Deletes each listed file and its preview, then removes the working folder if no files
    ''' remain. An IOException stops the loop at that file and shows a warning.
    ''' </summary>
    Private Sub DeleteNewFiles(ByVal aPhoto As ArrayList)
        Try
            For i As Integer = 0 To aPhoto.Count - 1
                Dim f As String = CStr(aPhoto(i))
                If File.Exists(f) Then
                    File.Delete(f)
                End If
                Dim f_pr As String = GetPreviewName(CStr(aPhoto(i)))
                If File.Exists(f_pr) Then
                    File.Delete(f_pr)
                End If
            Next

            Try

                If Directory.Exists(sRootFolder) Then
                    ' Directory.Delete here is not recursive, so it runs only when GetFiles
                    ' reports no files at the top level.
                    If Directory.GetFiles(sRootFolder).Length = 0 Then
                        Directory.Delete(sRootFolder)
                    End If
                End If
            Catch ex As UnauthorizedAccessException
                logger.Error("Доступ к временной директории запрещен", ex)
            End Try
        Catch ex As System.IO.IOException
            Alert.Warning(Nothing, "Невозможно удалить файл(ы). Возможно, он(и) занят(ы) другой программой." + vbCrLf + "Попробуйте закрыть все программы, которые могут использовать этот(эти) файл(ы).")
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For a new record this is the temp folder, not the procedure's photo folder.
    ''' </summary>
    Public Function GetRootFolder() As String
        If Not sRootFolder Is Nothing Then
            Return sRootFolder
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Joins folder and name with a backslash; String.Empty for an index outside the list.
    ''' </summary>
    Public Function GetFilePath(ByVal id As Integer) As String
        If id >= 0 AndAlso id < photoData.Count Then
            Return sRootFolder & "\" & CStr(photoData(id))
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Opens the file with the program the shell associates with its type; an index outside the
    ''' list does nothing and a start failure is shown as a warning.
    ''' </summary>
    Public Sub ShowById(ByVal id As Integer)
        If id >= 0 AndAlso id < photoData.Count Then
            Try
                Dim si As ProcessStartInfo = New ProcessStartInfo(sRootFolder & "\" & CStr(photoData(id)))
                si.UseShellExecute = True
                Dim p As Process = Process.Start(si)
            Catch ex As Exception
                Alert.Warning(Nothing, "Ошибка при открытии файла: " + CStr(photoData(id)) + " " + ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' "C:\p\a.png" becomes "C:\p\preview-a.jpeg"; the extension is always .jpeg, so a.png and
    ''' a.jpg map to the same preview file.
    ''' </summary>
    Private Function GetPreviewName(ByVal fullName As String) As String
        Return Path.GetDirectoryName(fullName) & "\" & PR_EXT & Path.GetFileNameWithoutExtension(fullName) & ".jpeg"
    End Function

    ''' <summary>
    ''' Writes the preview for FullFileName at w by h and returns False if the file cannot be
    ''' decoded or copied. The file is read into a MemoryStream and closed before decoding, so the
    ''' image is not read from the open file.
    ''' </summary>
    Private Function CreateThumbnail(ByVal FullFileName As String, ByVal w As Integer, ByVal h As Integer) As Boolean
        Try
            Dim f As FileInfo = New FileInfo(FullFileName)
            Dim fs As FileStream = New FileStream(FullFileName, FileMode.Open, FileAccess.Read)
            ' VB array bounds are inclusive, so the buffer is one byte longer than the file; only
            ' f.Length bytes go into ms.
            Dim bytes() As Byte = New Byte(f.Length) {}
            Dim ms As MemoryStream = New MemoryStream(CInt(f.Length))
            Dim br As BinaryReader = New BinaryReader(fs)
            br.Read(bytes, 0, f.Length)
            br.Close()
            fs.Close()
            ms.Write(bytes, 0, CInt(f.Length))
            Dim img As Image
            Dim fn As String
            Try
                img = Image.FromStream(ms)
                fn = GetPreviewName(FullFileName)
            Catch
                Return False
            End Try

            ' An image that already fits within w by h is copied byte for byte as its preview,
            ' keeping its original format under the .jpeg name.
            If img.Width <= w AndAlso img.Height <= h Then
                img.Dispose()
                Try
                    File.Copy(FullFileName, fn, True)
                Catch
                    Alert.Warning(Nothing, "Не могу скопировать файл " & FullFileName & ". Возможно файл удален или занят другой программой")
                    Return False
                End Try
                Return True
            End If
            ' Otherwise the preview is exactly w by h, scaled on each axis separately. With 160 by
            ' 120, an 800x600 photo scales by 0.2 both ways, while 1000x500 scales by 0.16 and
            ' 0.24 and is stretched. A 100x300 photo exceeds only the height but is still widened
            ' by 1.6.
            Dim bm As Bitmap = New Bitmap(w, h, Imaging.PixelFormat.Format24bppRgb)
            bm.SetResolution(img.HorizontalResolution, img.VerticalResolution)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.Clear(Color.White)
            g.ScaleTransform(CSng(w / img.Width), CSng(h / img.Height))
            g.DrawImage(img, 0, 0)
            g.Dispose()
            ' An older preview is removed before the new one is saved.
            If File.Exists(fn) Then
                File.Delete(fn)
            End If
            bm.Save(fn, System.Drawing.Imaging.ImageFormat.Jpeg)
            bm.Dispose()
            img.Dispose()
            Return True
        Catch ex As OutOfMemoryException
            Alert.Warning(Nothing, "Не удалось загрузить изображение из файла " & FullFileName & vbCrLf & " (возможно изображение имеет неверный формат).")
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Queues the full path and drops the name from photoData at once, while the file stays until
    ''' Commit. A repeated request for the same name returns False. Rollback brings the name back by
    ''' re-reading the folder.
    ''' </summary>
    Public Function DeletePhotoByName(ByVal s As String, ByVal rowPhotoOwner As DataRow) As Boolean
        Dim f As String = Path.Combine(sRootFolder, s)
        If Not opDeletePhoto.Contains(f) Then
            opDeletePhoto.Add(f)
            photoData.Remove(s)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the preview image, not the original, and Nothing when no preview exists; the index
    ''' is not range-checked, so a bad id throws from the ArrayList.
    ''' </summary>
    Public Function GetById(ByVal id As Integer) As Image
        log.WarnFormat("{0} GetById", GetType(PhotoBO).Name)
        Dim fn As String = Path.Combine(sRootFolder, CStr(photoData(id)))
        Dim full_name2 As String = GetPreviewName(fn)
        If File.Exists(full_name2) Then
            Try
                Dim f As FileInfo = New FileInfo(full_name2)
                Dim fs As FileStream = New FileStream(full_name2, FileMode.Open, FileAccess.Read)
                Dim bytes() As Byte = New Byte(f.Length) {}
                Dim ms As MemoryStream = New MemoryStream(CInt(f.Length))
                Dim br As BinaryReader = New BinaryReader(fs)
                br.Read(bytes, 0, f.Length)
                br.Close()
                fs.Close()
                ms.Write(bytes, 0, CInt(f.Length))
                Return Image.FromStream(ms)
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            End Try
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Copies the file into the working folder under its own name; if that name already exists
    ''' nothing is copied and False is returned. Success is recorded in both lists before the
    ''' preview is made, so a failed preview still counts as an added photo and returns True.
    ''' </summary>
    Public Function AddPhotoByName(ByVal file2 As String, ByVal w As Integer, ByVal h As Integer, ByVal rowPhotoOwner As DataRow, ByRef isReadOnly As Boolean) As Boolean
        Dim fileName As String = Path.GetFileName(file2)
        Dim full_name2 As String
        full_name2 = Path.Combine(sRootFolder, fileName)
        If Not File.Exists(full_name2) Then
            Try
                If Not Directory.Exists(sRootFolder) Then Directory.CreateDirectory(sRootFolder)
                File.Copy(file2, full_name2, True)
            Catch ex As Exception
                Alert.Error("Не могу скопировать файл " & file2 & ". Возможно файл удален или занят другой программой", ex)
                Return False
            End Try

            opAddPhoto.Add(full_name2)
            photoData.Add(fileName)
            CreateThumbnail(full_name2, w, h)
            Return True
        End If
        Return False
    End Function

    ''' <summary>копирует фс в директорию фотографий контракта</summary>
    Public Sub CommitNewItem(ByVal id As Guid)
        ' Queued deletions are applied first so deleted photos are not moved into the record's
        ' folder.
        Commit()
        Try
            contractStorePath = Path.Combine(contractStorePath, id.ToString)
            If Directory.Exists(contractStorePath) Then
                ' An existing folder for this id is wiped so the result mirrors the temp folder
                ' exactly; with no photos, no new folder is created.
                Directory.Delete(contractStorePath, True)
            End If
            If Directory.Exists(sRootFolder) Then
                Dim di As DirectoryInfo = New DirectoryInfo(sRootFolder)
                Try
                    Dim photos() As FileInfo = di.GetFiles()
                    If photos.Length > 0 Then
                        Directory.CreateDirectory(contractStorePath)
                        For Each f As FileInfo In photos
                            ' Each file is copied with overwrite, then deleted from the temp
                            ' folder, and finally the temp folder itself is removed recursively.
                            File.Copy(f.FullName, Path.Combine(contractStorePath, f.Name), True)
                            File.Delete(f.FullName)
                        Next
                    End If
                    Directory.Delete(sRootFolder, True)
                Catch ex As UnauthorizedAccessException
                    logger.Error("Доступ к временной директории запрещен", ex)
                End Try
            End If
        Catch ex As Exception
            Alert.Error("Не могу скопировать файлы директории " & sRootFolder & ". Возможно файл(ы) удален(ы) или занят(ы) другой программой.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves the item's folder through the last ItemList row's manager procedure and deletes it
    ''' recursively. A BOException carrying MsgFolderRec is ignored, other BOExceptions are
    ''' rethrown, and any other error is shown to the user.
    ''' </summary>
    Public Shared Sub DeleteItemListPhoto(ByVal id As Guid)
        Try
            Dim ildsList As ItemListDS = ItemListBO.GetById(id)
            If ildsList.ItemList.Rows.Count > 0 Then
                Dim ildr As ItemListDS.ItemListRow = ildsList.ItemList(ildsList.ItemList.Count - 1)
                Dim mpdr As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(ildr.manproc_id).ManagerProcedure(0)
                Dim fn As String = GetItemPath(mpdr.manager_id, mpdr.deptor_id, mpdr.procedure_id, id)
                If Directory.Exists(fn) Then
                    Directory.Delete(fn, True)

                End If
            End If
        Catch bx As BOException
            If bx.Message = MsgFolderRec Then
            Else
                Throw
            End If
        Catch ex As Exception
            Alert.Error("Не возможно удалить директории или файлы фотографий объекта конкурсной массы, так как они возможно используются другими программами.", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Pairs old and new records by position, not by id. Old item ids are collected in group order
    ''' then item order, and the new procedure's items are walked in the same order, copying the old
    ''' folder at the same counter. Debtor debt folders are paired the same way. If the new side has
    ''' more entries, the index throws and the error is shown, leaving the copies already made.
    ''' </summary>
    Public Shared Sub CopyFotosToNewProcFolder(ByVal mg_id As Guid, ByVal old_proc_id As Guid, ByVal new_proc_id As Guid, ByVal dp_id As Guid)
        Dim old_proc_path As String = GetPath(mg_id, dp_id, old_proc_id)
        Dim new_proc_path As String = GetPath(mg_id, dp_id, new_proc_id)
        Try
            'старые и новые id объектов фотографий что бы потомучто могу не по порядку
            Dim old_manproc_id As Guid = ManagerProcedureBO.GetManProcID(mg_id, old_proc_id, dp_id, Nothing)
            Dim old_ig As ItemGroupDS.ItemGroupDataTable = ItemGroupBO.GetList(old_manproc_id).ItemGroup
            Dim id_list As List(Of Guid) = New List(Of Guid)

            For Each id_row As ItemGroupDS.ItemGroupRow In old_ig.Rows
                Dim ildt As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(old_manproc_id, id_row.group_id).ItemList
                For Each il As ItemListDS.ItemListRow In ildt.Rows
                    id_list.Add(il.item_id)
                Next
            Next

            Dim deptor_debt_ids As List(Of Guid) = New List(Of Guid)
            Dim ds As DeptorsDebtDS = BO.DeptorDebtsBO.GetByManProcId(old_manproc_id, Nothing)
            For Each ddr As DeptorsDebtDS.DeptorsDebtRow In ds.DeptorsDebt
                deptor_debt_ids.Add(ddr.ID)
            Next

            Dim new_manproc_id As Guid = ManagerProcedureBO.GetManProcID(mg_id, new_proc_id, dp_id, Nothing)
            Dim new_ig As ItemGroupDS.ItemGroupDataTable = ItemGroupBO.GetList(new_manproc_id).ItemGroup
            Dim counter As Integer = 0
            For Each id_row As ItemGroupDS.ItemGroupRow In new_ig.Rows
                Dim ildt As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(new_manproc_id, id_row.group_id).ItemList
                For Each il As ItemListDS.ItemListRow In ildt.Rows
                    Dim source_path As String = IO.Path.Combine(old_proc_path, id_list(counter).ToString)
                    Dim dest_path As String = IO.Path.Combine(new_proc_path, il.item_id.ToString)
                    CopyDirictory(source_path, dest_path)
                    counter += 1
                Next
            Next

            counter = 0
            Dim deptor_debt As DeptorsDebtDS = BO.DeptorDebtsBO.GetByManProcId(new_manproc_id, Nothing)
            For Each ddr As DeptorsDebtDS.DeptorsDebtRow In deptor_debt.DeptorsDebt
                Dim source_path As String = IO.Path.Combine(old_proc_path, deptor_debt_ids(counter).ToString)
                Dim dest_path As String = IO.Path.Combine(new_proc_path, ddr.ID.ToString)
                CopyDirictory(source_path, dest_path)
                counter += 1
            Next
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A missing source does nothing. The destination is always recreated empty, so File.Copy never
    ''' meets an existing file. Only top-level files are copied, and on any copy error the
    ''' destination is removed.
    ''' </summary>
    Public Shared Sub CopyDirictory(ByVal SourceDir As String, ByVal DestDir As String)

        If Not Directory.Exists(SourceDir) Then
            Exit Sub
        End If
        If Not Directory.Exists(DestDir) Then
            Directory.CreateDirectory(DestDir)
        Else
            Directory.Delete(DestDir, True)
            Directory.CreateDirectory(DestDir)
        End If
        Dim source_dir As DirectoryInfo = New DirectoryInfo(SourceDir)
        Dim photos() As FileInfo = source_dir.GetFiles()
        Try
            For Each f As FileInfo In photos
                File.Copy(Path.Combine(SourceDir, f.Name), Path.Combine(DestDir, f.Name))
            Next
        Catch ex As Exception
            Alert.Error("Не могу скопировать фотографии в новую директорию", ex)
            Directory.Delete(DestDir, True)
        End Try
    End Sub

    ''' <summary> проверяет выполнение условия: размер фотографий объекта должен быть меньше размера свободного места на диске</summary>
    ''' <returns>возвращает оставшееся после копирования место или -1 в случае ошибки</returns>
    Public Shared Function IsDiskFreeSpaceEnougth(ByVal mg_id As Guid, ByVal proc_id As Guid, ByVal dp_id As Guid) As Long
        ' Sums the sizes of files in every item folder of the procedure, but not debtor debt
        ' folders, and subtracts that sum from the free space of AConnectedFMRoot. For example, 10
        ' GB free and 3 GB of photos gives 7 GB, while a negative result means the photos would
        ' not fit. Lookup errors return -1.
        Dim FreeSpaceAfterCopy As Long
        Dim FreeSpace As Long = GetFreeSpace(Settings.Instance.AConnectedFMRoot)
        Dim BasePath As String = GetPath(mg_id, dp_id, proc_id)
        Dim itemPath As String
        Dim itemsSpaceSum As Long = 0

        Try
            'старые и новые id объектов фотографий что бы потомучто могу не по порядку
            Dim man_proc_id As Guid = ManagerProcedureBO.GetManProcID(mg_id, proc_id, dp_id, Nothing)
            Dim igDT As ItemGroupDS.ItemGroupDataTable = ItemGroupBO.GetList(man_proc_id).ItemGroup

            For Each igDR As ItemGroupDS.ItemGroupRow In igDT.Rows

                Dim iSDT As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(man_proc_id, igDR.group_id).ItemList

                For Each iSDR As ItemListDS.ItemListRow In iSDT.Rows
                    itemPath = IO.Path.Combine(BasePath, iSDR.item_id.ToString)
                    If System.IO.Directory.Exists(itemPath) Then

                        Dim photosSourceInfo As DirectoryInfo = New DirectoryInfo(itemPath)
                        Dim photos() As FileInfo = photosSourceInfo.GetFiles()

                        For Each f As FileInfo In photos
                            itemsSpaceSum += f.Length
                        Next

                    End If

                Next
            Next
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
            Return -1

        End Try

        ' The ToString and CLng round trip returns the same value as FreeSpace.
        FreeSpaceAfterCopy = CLng(FreeSpace.ToString) - itemsSpaceSum
        Return FreeSpaceAfterCopy

    End Function

    ''' <summary> функция показывает остаток свободного места на диске базы данных</summary>
    Public Shared Function GetFreeSpace(ByVal path As String) As Long

        ' Returns only the first value filled by WinAPI.GetDiskFreeSpaceEx; the other two are
        ' discarded, and a trailing backslash is appended to the path.
        Dim il As Long
        Dim itl As Long
        Dim [If] As Long
        WinAPI.GetDiskFreeSpaceEx(path & "\", il, itl, [If])

        Return il
    End Function

End Class
