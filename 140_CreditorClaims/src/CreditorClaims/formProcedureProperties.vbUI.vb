' Runs the "attachedFile" tab of the procedure properties form, which lists, previews, adds,
' deletes, opens and prints files in a per-procedure "Приложенные файлы" folder. The folder path
' and the ManagerProcedureForm parent are resolved on first use and cached in fields. The preview
' area is either a document preview host or a picture box: LayoutPreview sizes both from the file
' list control and the screen scale ratio, ViewSelectedFile keeps only one of them on the tab, and
' ClearPreview removes both. Printing stores the chosen file in a field first, because the
' extension check and the page handler both read it from there.
Imports System.Drawing.Printing
Imports System.IO
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces

Namespace CreditorClaims

    Public Class AttachedFilesTab
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedurePropsAttachedFileTabExternal

        Shared l As ILog = LogManager.GetLogger(GetType(AttachedFilesTab))
        ''' <summary>
        ''' Lower-case extensions that PrintAttachedFile sends to the PrintImage handler instead of
        ''' to the shell's PrintTo verb.
        ''' </summary>
        Private ReadOnly AvailableImageExtensions As List(Of String) = New List(Of String) From {".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tiff", ".tga"}

        ''' <summary>
        ''' The file being printed. PrintAttachedFile sets it before ImageExtensionPredicate and
        ''' PrintImage read it.
        ''' </summary>
        Dim _AttachedFileForDisplayOnPrint As FileInfo

        Private _AttacedFilesPath As String = String.Empty

        Private _parentForm As ManagerProcedureForm

        Private PreviewImageWidth As Integer
        Private PreviewImageHeight As Integer

        ''' <summary>
        ''' Computed once per tab instance from manproc_id and then reused, so a later change of
        ''' manproc_id on the row does not move the folder.
        ''' </summary>
        Private ReadOnly Property GetAttacedFilesPath As String
            Get
                If String.IsNullOrEmpty(_AttacedFilesPath) Then
                    _AttacedFilesPath = Path.Combine(FileStorageBO.GetProcedureFolderPath(ManProc.manproc_id), "Приложенные файлы")
                End If
                Return _AttacedFilesPath
            End Get
        End Property

        ''' <summary>
        ''' DirectCast throws InvalidCastException if Parent is not a ManagerProcedureForm. The
        ''' result is cached after the first successful cast.
        ''' </summary>
        Private ReadOnly Property GetParentForm As ManagerProcedureForm
            Get
                If _parentForm Is Nothing Then
                    _parentForm = DirectCast(Parent, ManagerProcedureForm)
                End If
                Return _parentForm
            End Get
        End Property

        Public Sub New(form As Form, row As ManagerProcedureDS.ManagerProcedureRow, deptor As DeptorDS.DeptorRow, manager As ManagerDS.ManagerRow)
            MyBase.New(form, row, deptor, manager)
            ' Layout runs in the constructor, so the parent form and its wbAttacedFiles,
            ' previewHandlerHost and photoPreview controls must already be reachable through
            ' Parent here.
            LayoutPreview()
        End Sub

        ''' <summary>
        ''' Places both preview controls to the right of wbAttacedFiles: they start 30% across its
        ''' width and 50*ratio down, and are 100*ratio shorter than it. For example, with the list
        ''' at (0,0), 1000x600 and ratio 1.0, this gives x=310, y=50, width=680 and height=500.
        ''' </summary>
        Public Sub LayoutPreview()
            Dim curPropertiesForm = GetParentForm
            Dim CurRatio As Double = curPropertiesForm.GetCurrentRatio
            Dim x = CInt(curPropertiesForm.wbAttacedFiles.Location.X + curPropertiesForm.wbAttacedFiles.Size.Width * 0.3 + 10 * CurRatio)
            Dim y = CInt(curPropertiesForm.wbAttacedFiles.Location.Y + 50 * CurRatio)
            Dim height = CInt(curPropertiesForm.wbAttacedFiles.Size.Height - 100 * CurRatio)
            Dim width = CInt(curPropertiesForm.wbAttacedFiles.Size.Width - x - 10 * CurRatio)

            ' Large scales shift x and trim the width more. For example, with ratio 1.25 and the
            ' same 1000-wide list, x=CInt(987.5*0.3)=296 and width=1000-296-50=654.
            If CurRatio >= 1.5 Then
                x = CInt(curPropertiesForm.wbAttacedFiles.Location.X + (curPropertiesForm.wbAttacedFiles.Size.Width - 35 * CurRatio) * 0.3)
                width = CInt(curPropertiesForm.wbAttacedFiles.Size.Width - x - 65 * CurRatio)
            ElseIf CurRatio >= 1.25 Then
                x = CInt(curPropertiesForm.wbAttacedFiles.Location.X + (curPropertiesForm.wbAttacedFiles.Size.Width - 10 * CurRatio) * 0.3)
                width = CInt(curPropertiesForm.wbAttacedFiles.Size.Width - x - 40 * CurRatio)
            End If

            curPropertiesForm.previewHandlerHost.Location = New Point(x, y)
            curPropertiesForm.previewHandlerHost.Size = New Size(width, height)
            curPropertiesForm.photoPreview.Location = New Point(x, y)
            curPropertiesForm.photoPreview.Size = New Size(width, height)

            PreviewImageWidth = curPropertiesForm.photoPreview.Size.Width
            PreviewImageHeight = curPropertiesForm.photoPreview.Size.Height

            ' Only at a ratio of 1.5 or more are the stored image sizes made smaller than the
            ' picture box, by 100*ratio in each direction.
            If CurRatio >= 1.5 Then
                PreviewImageWidth = CInt(curPropertiesForm.photoPreview.Size.Width - 100 * CurRatio)
                PreviewImageHeight = CInt(curPropertiesForm.photoPreview.Size.Height - 100 * CurRatio)
            End If
        End Sub

        Public Function GetTabName() As String Implements IManagerProcedurePropsAttachedFileTabExternal.GetTabName
            Return "attachedFile"
        End Function

        Public Sub TabReady() Implements IManagerProcedurePropsAttachedFileTabExternal.TabReady
            Parent.SetTabReady("additional")
        End Sub

        ''' <summary>
        ''' Returns the folder's file names (names only, no paths) as a JSON array. A missing folder
        ''' gives an empty array, and an exception is logged and also returns "[]".
        ''' </summary>
        Public Function GetContentForTab() As String Implements IManagerProcedurePropsAttachedFileTabExternal.GetContentForTab
            Dim result As String
            Try
                Dim tabData As New List(Of String)
                Dim dir As New DirectoryInfo(GetAttacedFilesPath)
                If dir.Exists Then
                    tabData = dir.GetFiles().Select(Function(v) v.Name).ToList()
                End If
                result = JsonConvert.SerializeObject(tabData)
            Catch ex As Exception
                l.ErrorFormat("Ошибка при подготовке данных для формы 'Свойства процедуры', вкладка 'Общая информация': {0}", ex)
                result = "[]"
            End Try
            Return result
        End Function

        Public Sub ViewSelectedFile(fileName As String) Implements IManagerProcedurePropsAttachedFileTabExternal.ViewSelectedFile

            Dim curPropertiesForm = GetParentForm
            If Not String.IsNullOrEmpty(fileName) Then
                ' Extensions are compared exactly, so ".DOCX" or ".GIF" fall through to the last
                ' branch. Each branch takes one preview control off the tab and adds the other.
                ' SetChildIndex 0 puts it in front of the other controls.
                If Path.GetExtension(fileName) = ".docx" OrElse Path.GetExtension(fileName) = ".doc" Then
                    curPropertiesForm.tabAttacedFiles.Controls.Remove(curPropertiesForm.photoPreview)
                    curPropertiesForm.tabAttacedFiles.Controls.Add(curPropertiesForm.previewHandlerHost)
                    curPropertiesForm.tabAttacedFiles.Controls.SetChildIndex(curPropertiesForm.previewHandlerHost, 0)
                    Dim filePath = Path.Combine(GetAttacedFilesPath, fileName)
                    curPropertiesForm.previewHandlerHost.Open(filePath)
                ElseIf Path.GetExtension(fileName) = ".gif" Then
                    curPropertiesForm.tabAttacedFiles.Controls.Remove(curPropertiesForm.previewHandlerHost)
                    curPropertiesForm.tabAttacedFiles.Controls.Add(curPropertiesForm.photoPreview)
                    curPropertiesForm.tabAttacedFiles.Controls.SetChildIndex(curPropertiesForm.photoPreview, 0)
                    curPropertiesForm.photoPreview.Image = IconList.GetImage("preview.png")
                Else
                    curPropertiesForm.tabAttacedFiles.Controls.Remove(curPropertiesForm.previewHandlerHost)
                    curPropertiesForm.tabAttacedFiles.Controls.Add(curPropertiesForm.photoPreview)
                    curPropertiesForm.tabAttacedFiles.Controls.SetChildIndex(curPropertiesForm.photoPreview, 0)
                    Dim File As New ItemListFile(Path.Combine(GetAttacedFilesPath, fileName))
                    If File.FileType = ItemListFile.FileTypes.Image Then
                        ' An image that fits the box in both width and height is shown as it is.
                        ' Otherwise a new bitmap is made at exactly the box size, so the aspect
                        ' ratio is not kept. Files that ItemListFile does not treat as images get
                        ' the generic icon.
                        If curPropertiesForm.photoPreview.Width >= File.AFile.Width And curPropertiesForm.photoPreview.Height >= File.AFile.Height Then
                            curPropertiesForm.photoPreview.Image = File.AFile
                        Else
                            curPropertiesForm.photoPreview.Image = New Bitmap(File.AFile, curPropertiesForm.photoPreview.Size)
                        End If
                    Else
                        curPropertiesForm.photoPreview.Image = IconList.GetImage("preview.png")
                    End If
                End If

            End If
        End Sub

        Public Function AddAttachedFile() As String Implements IManagerProcedurePropsAttachedFileTabExternal.AddAttachedFile
            Dim result As New List(Of String)
            Dim dlg = New OpenFileDialog()
            dlg.Multiselect = True
            If dlg.ShowDialog = DialogResult.OK Then
                ' CreateDirectory does nothing if the folder already exists. Each chosen file is
                ' saved into it through ItemListFile, and the name reported back is that object's
                ' FileName.
                Directory.CreateDirectory(GetAttacedFilesPath)
                For Each CurrentFile As String In dlg.FileNames
                    Dim File As New ItemListFile(CurrentFile)
                    File.Save(GetAttacedFilesPath)
                    result.Add(File.FileName)
                Next
                ' Statistics and analytics are sent once per confirmed dialog, not once per file.
                ' Cancelling sends nothing and returns "[]".
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.AttachFileToMailActionLog, Nothing)
                GoogleAnalytics.Instance().SendAction("Свойства процедуры", "Добавить файл", "Добавление файла в Свойствах процедуры")
            End If
            Return JsonConvert.SerializeObject(result)
        End Function

        Public Function RemoveAttachedFile(fileName As String) As Boolean Implements IManagerProcedurePropsAttachedFileTabExternal.RemoveAttachedFile
            Dim result As Boolean
            Try
                ' Returns whether the user answered yes, and only then is the file deleted. The
                ' analytics action is sent in both cases. Any exception, including one from the
                ' delete, is logged and gives False.
                Dim IsClick = Alert.YesNoWarning(GetParentForm, "Вы действительно хотите удалить этот файл?")
                If IsClick Then
                    System.IO.File.Delete(Path.Combine(GetAttacedFilesPath, fileName))
                End If
                GoogleAnalytics.Instance().SendAction("Свойства процедуры", "Удалить файл", "Удаление файла в Свойствах процедуры")
                result = IsClick
            Catch ex As Exception
                l.ErrorFormat("Ошибка при удалении файла на форме 'Свойства процедуры', вкладка 'Общая информация': {0}", ex)
                result = False
            End Try
            Return result
        End Function

        Public Sub OpenAttachedFileFolder() Implements IManagerProcedurePropsAttachedFileTabExternal.OpenAttachedFileFolder
            Dim di As New DirectoryInfo(GetAttacedFilesPath)
            ' The folder is created first so that opening it through the shell works even before
            ' any file has been attached.
            If Not di.Exists Then
                di.Create()
            End If
            Process.Start(GetAttacedFilesPath)
        End Sub

        Public Sub PrintAttachedFile(fileName As String) Implements IManagerProcedurePropsAttachedFileTabExternal.PrintAttachedFile
            If Not String.IsNullOrEmpty(fileName) Then
                Try
                    ' Set before the dialog because ImageExtensionPredicate and PrintImage both
                    ' read this field rather than taking the file as a parameter.
                    _AttachedFileForDisplayOnPrint = New FileInfo(Path.Combine(GetAttacedFilesPath, fileName))
                    Using dlg = New PrintDialog()
                        If dlg.ShowDialog = DialogResult.OK Then
                            ' Compares the file's lower-cased extension with each entry in the
                            ' list. For example, "Scan.JPG" matches ".jpg" and is drawn by
                            ' PrintImage, while "act.pdf" gives -1 and goes to the shell.
                            If AvailableImageExtensions.FindIndex(AddressOf ImageExtensionPredicate) >= 0 Then
                                dlg.Document = New PrintDocument() With {.PrinterSettings = dlg.PrinterSettings}
                                AddHandler dlg.Document.PrintPage, AddressOf PrintImage
                                dlg.Document.Print()
                            Else
                                ' Non-image files are printed by the application registered for
                                ' the PrintTo verb. The chosen printer name is passed in double
                                ' quotes as the argument.
                                Dim pi As New ProcessStartInfo(_AttachedFileForDisplayOnPrint.FullName) With {
                                    .Arguments = String.Concat(Chr(34), dlg.PrinterSettings.PrinterName, Chr(34)),
                                    .CreateNoWindow = True,
                                    .WindowStyle = ProcessWindowStyle.Hidden,
                                    .UseShellExecute = True,
                                    .Verb = "PrintTo"
                                }
                                Process.Start(pi)
                            End If
                        End If
                    End Using
                Catch ex As Exception
                    l.ErrorFormat("Ошибка при попытки напечатать файл: {0}", ex)
                    Alert.ShowErrorBox(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Draws the image at the page origin at its own size on a single page. The Using block
        ''' releases the file once the image is drawn.
        ''' </summary>
        Private Sub PrintImage(sender As Object, e As PrintPageEventArgs)
            Using img = Image.FromFile(_AttachedFileForDisplayOnPrint.FullName)
                e.Graphics.DrawImage(img, New Point(0, 0))
            End Using
        End Sub

        ''' <summary>
        ''' Takes both preview controls off the tab. ViewSelectedFile adds the right one back the
        ''' next time a file is selected.
        ''' </summary>
        Public Sub ClearPreview() Implements IManagerProcedurePropsAttachedFileTabExternal.ClearPreview
            GetParentForm.tabAttacedFiles.Controls.Remove(GetParentForm.photoPreview)
            GetParentForm.tabAttacedFiles.Controls.Remove(GetParentForm.previewHandlerHost)
        End Sub

        Private Function ImageExtensionPredicate(ext As String) As Boolean
            Return ext = _AttachedFileForDisplayOnPrint.Extension.ToLower
        End Function

    End Class

End Namespace
