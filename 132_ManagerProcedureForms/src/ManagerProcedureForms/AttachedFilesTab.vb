' Manages the attached-files tab of the procedure properties form. Files live in a per-procedure
' subfolder whose path is built once and cached, and file names travel to and from the caller as
' JSON lists. Adding copies chosen files into that folder, and removing deletes one after a yes/no
' prompt. Viewing moves one of two preview controls owned by the parent ManagerProcedureForm into
' the tab, and ApplyPreviewLayout, run from the constructor, positions both. Printing stores the
' chosen file in a field that both the extension test and the page handler read, so those work
' only after PrintAttachedFile has set it.
Imports System.IO
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Data.CS
Imports OBVEVO.Interop
Imports OBVEVO.WebForms.Forms.Contact
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.ManagerProcedureSerialization

Namespace ManagerProcedureForms
Public Class AttachedFilesTab
    Inherits ManagerProcedureTabBase
    Implements IManagerProcedurePropsAttachedFileTabExternal

    ''' <summary>
    ''' Name of the subfolder, under the procedure's storage folder, that holds attached files.
    ''' </summary>
    Private Const FOLDER_CONTACTS As String = "Приложенные файлы"
    ''' <summary>
    ''' Built on first use from ManProc's id and cached in _GetAttacedFilesPath. An empty cache is
    ''' treated as not yet computed.
    ''' </summary>
    Private ReadOnly Property GetAttacedFilesPath As String
        Get
            If String.IsNullOrEmpty(_GetAttacedFilesPath) Then
                _GetAttacedFilesPath = System.IO.Path.Combine(FileStorageBO.GetProcedureFolderPath(ManProc.manproc_id), FOLDER_CONTACTS)
            End If
            Return _GetAttacedFilesPath
        End Get
    End Property
    ''' <summary>
    ''' Extensions printed by drawing the image directly. The comparison uses the lowercased file
    ''' extension, so entries must be lowercase with a leading dot.
    ''' </summary>
    Private AvalaibleExtensions As List(Of String) = New List(Of String)({".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tiff", ".tga"})
    ''' <summary>
    ''' Set by PrintAttachedFile and read by GetSelectedFileInfoExtension and PrintImageTask.
    ''' </summary>
    Private _SelectedFileInfo As FileInfo
    Private _GetAttacedFilesPath As String = String.Empty
    Private _ParentForm As ManagerProcedureForm
    ''' <summary>
    ''' Cast lazily. CType throws if Parent is not a ManagerProcedureForm, and the constructor hits
    ''' this at once through ApplyPreviewLayout.
    ''' </summary>
    Private ReadOnly Property GetParentForm As ManagerProcedureForm
        Get
            If IsNothing(_ParentForm) Then
                _ParentForm = CType(Parent, ManagerProcedureForm)
            End If
            Return _ParentForm
        End Get
    End Property
    Private CalcWidthSize As Integer
    Private CalcHeightSize As Integer
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AttachedFilesTab))

    Public Sub New(ByVal parentForm As Form, ByVal manProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow, ByVal debtorRow As OBVEVO.Data.DeptorDS.DeptorRow, ByVal managerRow As OBVEVO.Data.ManagerDS.ManagerRow)
        MyBase.New(DirectCast(parentForm, IManagerProcedureForm), manProcRow, debtorRow, managerRow)
        ApplyPreviewLayout()
    End Sub

    ''' <summary>
    ''' Places both preview controls over the right part of wbAttacedFiles, scaled by the display
    ''' ratio. For example, at ratio 1.0 with X=0, Y=0, width 1000 and height 600: locPhoto = 300+10
    ''' = 310, locY = 50, height = 500 and width = 1000-310-10 = 680. The Double results are rounded
    ''' when assigned to Integer.
    ''' </summary>
    Public Sub ApplyPreviewLayout()
        Dim formParent = GetParentForm
        Dim currentRatio As Double = formParent.GetCurrentRatio
        Dim locPhoto As Integer = formParent.wbAttacedFiles.Location.X + formParent.wbAttacedFiles.Size.Width * 0.3 + 10 * currentRatio
        Dim locY As Integer = formParent.wbAttacedFiles.Location.Y + 50 * currentRatio
        Dim sizeHeight As Integer = formParent.wbAttacedFiles.Size.Height - 100 * currentRatio
        Dim sizePhoto As Integer = formParent.wbAttacedFiles.Size.Width - locPhoto - 10 * currentRatio
        ' Higher ratios shrink the base width before taking 30% and widen the right margin. At 1.5
        ' with width 1000: locPhoto = (1000-52.5)*0.3 = 284.25, which becomes 284, and the width
        ' is 1000-284-97.5 = 618.5, which banker's rounding turns into 618.
        If currentRatio >= 1.5 Then
            locPhoto = formParent.wbAttacedFiles.Location.X + (formParent.wbAttacedFiles.Size.Width - 35 * currentRatio) * 0.3
            sizePhoto = formParent.wbAttacedFiles.Size.Width - locPhoto - 65 * currentRatio
        ElseIf currentRatio >= 1.25 Then
            locPhoto = formParent.wbAttacedFiles.Location.X + (formParent.wbAttacedFiles.Size.Width - 10 * currentRatio) * 0.3
            sizePhoto = formParent.wbAttacedFiles.Size.Width - locPhoto - 40 * currentRatio
        End If
        formParent.previewHandlerHost.Location = New System.Drawing.Point(locPhoto, locY)
        formParent.previewHandlerHost.Size = New System.Drawing.Size(sizePhoto, sizeHeight)
        formParent.photoPreview.Location = New System.Drawing.Point(locPhoto, locY)
        formParent.photoPreview.Size = New System.Drawing.Size(sizePhoto, sizeHeight)
        CalcWidthSize = formParent.photoPreview.Size.Width
        CalcHeightSize = formParent.photoPreview.Size.Height
        ' At ratio 1.5 or more, the stored sizes are a further 100*ratio smaller than the control
        ' in each dimension.
        If currentRatio >= 1.5 Then
            CalcWidthSize = formParent.photoPreview.Size.Width - 100 * currentRatio
            CalcHeightSize = formParent.photoPreview.Size.Height - 100 * currentRatio
        End If
    End Sub

    Public Function GetTabName() As String Implements IManagerProcedurePropsAttachedFileTabExternal.GetTabName
        Return "attachedFile"
    End Function

    Public Sub TabReady() Implements IManagerProcedurePropsAttachedFileTabExternal.TabReady
        Parent.SetTabReady(GetTabName())
    End Sub

    ''' <summary>
    ''' Returns bare file names with no paths, and an empty list when the folder does not exist yet.
    ''' On error it logs and returns "[]".
    ''' </summary>
    Public Function GetContentForTab() As String Implements IManagerProcedurePropsAttachedFileTabExternal.GetContentForTab
        Try
            Dim attachedFilesList As New List(Of String)
            Dim di As New IO.DirectoryInfo(GetAttacedFilesPath)
            If di.Exists Then
                Dim aryFi As IO.FileInfo() = di.GetFiles()
                attachedFilesList = (From fi In aryFi Select fi.Name).ToList()
            End If
            Return Newtonsoft.Json.JsonConvert.SerializeObject(attachedFilesList)
        Catch ee As System.Exception
            Log.ErrorFormat("Ошибка при подготовке данных для формы 'Свойства процедуры', вкладка 'Общая информация':", ee)
        End Try
        Return "[]"
    End Function

    ''' <summary>
    ''' An empty name does nothing. Otherwise the other preview control is removed, and the chosen
    ''' one is added and moved to child index 0 so it is on top. The extension checks are
    ''' case-sensitive, so ".DOCX" goes to the image branch.
    ''' </summary>
    Public Sub ViewSelectedFile(ByVal fileName As String) Implements IManagerProcedurePropsAttachedFileTabExternal.ViewSelectedFile
        Dim formParent = GetParentForm
        If Not String.IsNullOrEmpty(fileName) Then
            If System.IO.Path.GetExtension(fileName) = ".docx" OrElse System.IO.Path.GetExtension(fileName) = ".doc" Then
                formParent.tabAttacedFiles.Controls.Remove(formParent.photoPreview)
                formParent.tabAttacedFiles.Controls.Add(formParent.previewHandlerHost)
                formParent.tabAttacedFiles.Controls.SetChildIndex(formParent.previewHandlerHost, 0)
                Dim file As String = (System.IO.Path.Combine(GetAttacedFilesPath, fileName))
                formParent.previewHandlerHost.Open(file)
            ElseIf System.IO.Path.GetExtension(fileName) = ".gif" Then
                formParent.tabAttacedFiles.Controls.Remove(formParent.previewHandlerHost)
                formParent.tabAttacedFiles.Controls.Add(formParent.photoPreview)
                formParent.tabAttacedFiles.Controls.SetChildIndex(formParent.photoPreview, 0)
                formParent.photoPreview.Image = OBVEVO.UIBase.IconList.GetImage("preview.png")
            Else
                formParent.tabAttacedFiles.Controls.Remove(formParent.previewHandlerHost)
                formParent.tabAttacedFiles.Controls.Add(formParent.photoPreview)
                formParent.tabAttacedFiles.Controls.SetChildIndex(formParent.photoPreview, 0)
                Dim lf As New ItemListFile(System.IO.Path.Combine(GetAttacedFilesPath, fileName))
                If lf.FileType = ItemListFile.FileTypes.ftBitmap Then
                    ' A bitmap that fits in both dimensions is shown as is. Otherwise it is
                    ' resized to exactly the control size, which stretches it without keeping its
                    ' proportions.
                    If formParent.photoPreview.Width >= lf.AFile.Width And formParent.photoPreview.Height >= lf.AFile.Height Then
                        formParent.photoPreview.Image = lf.AFile
                    Else
                        formParent.photoPreview.Image = New System.Drawing.Bitmap(lf.AFile, formParent.photoPreview.Size)
                    End If
                Else
                    formParent.photoPreview.Image = OBVEVO.UIBase.IconList.GetImage("preview.png")
                End If
            End If
        End If
    End Sub

    Public Function AddAttachedFile() As String Implements IManagerProcedurePropsAttachedFileTabExternal.AddAttachedFile
        Dim attachedFiles As New List(Of String)
        Dim fls As New OpenFileDialog With {.Multiselect = True}
        ' On cancel, nothing is copied, no statistics are sent, and an empty JSON list is
        ' returned.
        If fls.ShowDialog() = DialogResult.OK Then
            ' CreateDirectory does nothing if the folder already exists, so repeated adds are
            ' fine.
            System.IO.Directory.CreateDirectory(GetAttacedFilesPath)
            For Each fileItem In fls.FileNames
                Dim lf As New ItemListFile(fileItem)
                lf.Save(GetAttacedFilesPath)
                ' The name reported by ItemListFile after saving is returned, which is what the
                ' caller lists.
                attachedFiles.Add(lf.FileName)
            Next
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.AttachFileManagerProcedure, Nothing)
            GoogleAnalytics.Instance.SendAction("Свойства процедуры", "Добавить файл", "Добавление файла в Свойствах процедуры")
        End If
        Return Newtonsoft.Json.JsonConvert.SerializeObject(attachedFiles)
    End Function

    Public Function RemoveAttachedFile(ByVal fileName As String) As Boolean Implements IManagerProcedurePropsAttachedFileTabExternal.RemoveAttachedFile
        Try
            ' Returns the user's answer. The analytics event is sent even when the user declines,
            ' and a failed delete is logged and returns False.
            Dim lRes = Alert.YesNoWarning(GetParentForm, "Вы действительно хотите удалить этот файл?")
            If lRes Then
                System.IO.File.Delete(System.IO.Path.Combine(GetAttacedFilesPath, fileName))
            End If
            GoogleAnalytics.Instance.SendAction("Свойства процедуры", "Удалить файл", "Удаление файла в Свойствах процедуры")
            Return lRes
        Catch ee As System.Exception
            Log.ErrorFormat("Ошибка при удалении файла на форме 'Свойства процедуры', вкладка 'Общая информация':", ee)
        End Try
        Return False
    End Function

    Public Sub OpenAttachedFileFolder() Implements IManagerProcedurePropsAttachedFileTabExternal.OpenAttachedFileFolder
        Dim di As New IO.DirectoryInfo(GetAttacedFilesPath)
        ' The folder is created first so the shell always has something to open.
        If Not di.Exists Then
            di.Create()
        End If
        Process.Start(GetAttacedFilesPath)
    End Sub

    Public Sub PrintAttachedFile(ByVal fileName As String) Implements IManagerProcedurePropsAttachedFileTabExternal.PrintAttachedFile
        If Not String.IsNullOrEmpty(fileName) Then
            Try
                _SelectedFileInfo = New IO.FileInfo(System.IO.Path.Combine(GetAttacedFilesPath, fileName))
                Using pdSetup = New PrintDialog()
                    If pdSetup.ShowDialog() = DialogResult.OK Then
                        ' Listed image types are drawn through a PrintDocument. Any other file is
                        ' sent to its associated application through the shell "PrintTo" verb,
                        ' with the chosen printer name quoted as the argument.
                        If AvalaibleExtensions.FindIndex(AddressOf GetSelectedFileInfoExtension) >= 0 Then
                            pdSetup.Document = New System.Drawing.Printing.PrintDocument() With {.PrinterSettings = pdSetup.PrinterSettings}
                            AddHandler pdSetup.Document.PrintPage, AddressOf PrintImageTask
                            pdSetup.Document.Print()
                        Else
                            Dim psi As ProcessStartInfo = New ProcessStartInfo(_SelectedFileInfo.FullName)
                            psi.Arguments = """" & pdSetup.PrinterSettings.PrinterName & """"
                            psi.CreateNoWindow = True
                            psi.WindowStyle = ProcessWindowStyle.Hidden
                            psi.UseShellExecute = True
                            psi.Verb = "PrintTo"
                            Process.Start(psi)
                        End If
                    End If
                End Using
            Catch ee As Exception
                log.ErrorFormat("Ошибка при попытки напечатать файл: {0}", ee)
                ' Print failures are logged and also shown to the user.
                Alert.ShowErrorBox(ee)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Draws the image at its native size from the page's top-left corner. HasMorePages stays
    ''' False, so a single page is printed.
    ''' </summary>
    Private Sub PrintImageTask(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Using img = System.Drawing.Image.FromFile(_SelectedFileInfo.FullName)
            e.Graphics.DrawImage(img, New Point(0, 0))
        End Using
    End Sub
    ''' <summary>
    ''' Removes both controls, leaving no preview until ViewSelectedFile adds one back.
    ''' </summary>
    Public Sub ClearPreview() Implements IManagerProcedurePropsAttachedFileTabExternal.ClearPreview
        GetParentForm.tabAttacedFiles.Controls.Remove(GetParentForm.photoPreview)
        GetParentForm.tabAttacedFiles.Controls.Remove(GetParentForm.previewHandlerHost)
    End Sub

    ''' <summary>
    ''' Predicate for FindIndex over AvalaibleExtensions. It lowercases only the file's extension,
    ''' not the list entry.
    ''' </summary>
    Private Function GetSelectedFileInfoExtension(ByVal extension As String) As Boolean
        Return (extension = _SelectedFileInfo.Extension.ToLower())
    End Function
End Class
End Namespace
