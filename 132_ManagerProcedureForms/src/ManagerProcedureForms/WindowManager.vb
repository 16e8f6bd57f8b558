' Picks the screen to build for the current section of the procedure window, and keeps single
' instances of a main template form and a template list dialog. SetCurrentFolder must run before
' ShowCurrentSection, because the section key and the target view are both read from the stored
' controller. The procedure state, though, comes from the global controller instance. Two Xceed
' grid cell viewers follow. They draw icons for a document kind and for a template status, and the
' status viewer also shows a tooltip for the hovered cell.
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Namespace ManagerProcedureForms
Public Class WindowManager
    ''' <summary>
    ''' Created on the first ShowMainWindow call and reused on later calls.
    ''' </summary>
    Friend _mainWindow As ActionTemplateForm = Nothing
    ''' <summary>
    ''' Created on the first ShowDialogWindow call and reused on later calls.
    ''' </summary>
    Friend _dialogWindow As TemplateListForm = Nothing

    ''' <summary>
    ''' Created once when the class is first used and handed out by Instance, so every caller shares
    ''' the same stored controller and forms.
    ''' </summary>
    Private Shared _instance As New WindowManager

    ''' <summary>
    ''' Holds the controller whose view ShowCurrentSection fills. It stays Nothing until
    ''' SetCurrentFolder accepts a controller.
    ''' </summary>
    Public _currentFolder As MainController

    Public Sub New()
    End Sub

    ''' <summary>
    ''' экземпляр объекта разделов
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Instance() As WindowManager
        Get
            Return _instance
        End Get
    End Property


    ''' <summary>
    ''' A controller whose View is not a MainForm2 is ignored, and the previously stored controller
    ''' stays in place. Passing Nothing throws, because folder.View is read before any check.
    ''' </summary>
    Public Sub SetCurrentFolder(ByVal folder As MainController)
        If TypeOf folder.View Is MainForm2 Then
            Me._currentFolder = folder
        End If
    End Sub


    ''' <summary>
    ''' Builds the content for the section named by the stored controller's AMAState.CurrentSection,
    ''' passing the stored view to the chosen controller. It does nothing when the global state is
    ''' not a TemplateFormState, and also when the key matches no Case. Several keys share one
    ''' controller, for example ActionSection and ActionNameSection. The key is not passed on, so
    ''' those cases make identical calls.
    ''' </summary>
    Public Sub ShowCurrentSection()
        ' CType throws if the global controller instance is not a MainController. TryCast instead
        ' yields Nothing when the state is some other type, and that case is handled just below.
        Dim ProcedureInfo As TemplateFormState = TryCast(CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState, TemplateFormState)

        If ProcedureInfo Is Nothing Then Exit Sub

        ' The key is matched against the exact string literals below. If SetCurrentFolder has not
        ' stored a controller yet, this line throws.
        Select Case _currentFolder.AMAState.CurrentSection

            Case "ActionSection"
                'Действия
                ActionController.CreateInstance(_currentFolder.View)
            Case "ContactSection", "ContactSectionByType", "ContactSectionByProcedure"
                'Контакты
                ContactController.Initialize(_currentFolder.View)

            Case "ActionNameSection"
                'Регламент
                ActionController.CreateInstance(_currentFolder.View)
            Case "ActionGroupSection"
                'Группы действий
                ActionDocumentController.Create(_currentFolder.View)
            Case "RegistrySection", "RegistryClaimSection"
                'Реестр
                RegistryClaimController.Create(_currentFolder.View)
            Case "RegistryCreditorSection"
                'Реестр
                RegistryCreditorController.Create(_currentFolder.View)
            Case "MailSection"
                ' Почта 
                MailCommandPage.Create(_currentFolder.View)
            Case "MailInSection"
                'Входящие сообщения
                MailInController.Initialize(_currentFolder.View)
            Case "MailOutSection"
                'Исходящие сообщения
                Global.Exchange.MailOutController.Create(_currentFolder.View)
            Case "MailRegistrySection"
                'Реестры документов
                Global.Collections.MailRegistryController.CreateInstance(_currentFolder.View)
            Case "MailAgreementSection"
                'Согласования
                MailAgreementController.Initialize(_currentFolder.View)
            Case "MailOrderSection"
                'Приказы
                MailOrderController.Initialize(_currentFolder.View)
            Case "MailOtherSection"
                'Другие документы
                MailOtherController.Initialize(_currentFolder.View)
            Case "MassaSection"
                'Массовая рассылка
                Dim ManagerProcedureListDataTable As OBVEVO.Data.ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(ProcedureInfo.ManProcId)
                ' With no rows, the type checks are skipped and execution falls through to the
                ' meeting-based EstateController.
                If ManagerProcedureListDataTable.ManagerProcedure.Count > 0 Then
                    ' The row qualifies when either its own procedure_id or its p_parent_id equals
                    ' the GUID for debt restructuring or for property realization, which gives
                    ' four comparisons in total.
                    If ManagerProcedureListDataTable.ManagerProcedure(0).procedure_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)) _
                 OrElse ManagerProcedureListDataTable.ManagerProcedure(0).p_parent_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring)) _
                 OrElse ManagerProcedureListDataTable.ManagerProcedure(0).procedure_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization)) _
                 OrElse ManagerProcedureListDataTable.ManagerProcedure(0).p_parent_id.Equals(OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ManagerProcedureType.PropertyRealization)) Then
                        'массовая рассылка по доверенностям
                        PersonalItemController.CreateInstance(_currentFolder.View)
                        ' Leaving here keeps the meeting-based EstateController below from also
                        ' being created.
                        Exit Sub
                    End If
                End If
                'массовая рассылка по собранию
                EstateController.Initialize(_currentFolder.View)
            Case "MassaAllSectionByGroup"
                ' Массовая рассылка задачами
                EstateController.Initialize(_currentFolder.View)
            Case "MassaAllSectionByList"
                ' Builds the same EstateController as MassaSection's fallback and
                ' MassaAllSectionByGroup.
                EstateController.Initialize(_currentFolder.View)
            Case "MassaDeptorsPropertySection"
                DebtorsPropertyController.CreateInstance(_currentFolder.View)
            Case "FASection"
                'Дело
                FinancialAnalysisController.CreateInstance(_currentFolder.View)
            Case "AccountingSection"
                'Бух. отчетность
                AccountingController.CreateInstance(_currentFolder.View)
            Case "AccountingSummarySection"
                ' AccountingSummarySection uses AccountingAllController2, while
                ' AccountingAllSection below uses AccountingAllController.
                AccountingAllController2.CreateInstance(_currentFolder.View)
            Case "AccountingAllSection"
                'Бух. отчетность
                AccountingAllController.CreateInstance(_currentFolder.View)
            Case "AccountingIncomeSection"
                'Бух. отчетность
                AccountingIncomeController.CreateInstance(_currentFolder.View)
            Case "AccountingOutcomeSection"
                'Бух. отчетность
                AccountingOutcomeController.CreateInstance(_currentFolder.View)
            Case "AssemblySection"
                'Собрание кредиторов
                AssemblyController.Create(_currentFolder.View)
            Case "AnalyticsSection", "AnalyticsCardIndex", "AnalyticsProfile", "AnalyticsRequestHistoryWEB"
                AnalyticsController.CreateInstance(_currentFolder.View)
            Case "PersonalItemList"
                PersonalItemController.CreateInstance(_currentFolder.View)
            Case "Auction"
                AuctionWorkflowController.CreateInstance(_currentFolder.View)
            Case "Auction2"
                OBVEVO.Auction2Controller.Init(_currentFolder.View)
            Case "CashOperationsSection"
                ' Денежные операции
                AccountingController.CreateInstance(_currentFolder.View)
            ' The second key is matched exactly as written, including the guillemet quotation
            ' marks.
            Case "AssemblyCreditorSection", "«Перейти в раздел электронных собраний кредиторов»"
                'Собрание кредиторов
                AssemblyController.Create(_currentFolder.View)
            Case "AssemblyCommitteeCreditorSection"
                'Собрание комитета кредиторов
                AssemblyController.Create(_currentFolder.View)
            Case "AssemblyDevelopers"
                'Собрание кредиторов
                AssemblyController.Create(_currentFolder.View)
            Case "AssemblyWorkerSection"
                'Собрание кредиторов
                AssemblyController.Create(_currentFolder.View)
            Case "Scheduller"
                'Расписание
                Global.App.Tuples.SchedullerController.Create(_currentFolder.View)
            Case "RegistryClaimCurSection"
                'Реестр требований
                CreditorClaimController.Create(_currentFolder.View)
            Case "RegistryCreditorCurSection"
                'Реестр кредиторов
                RegistryCreditorCurController.CreateInstance(_currentFolder.View)
            Case "RegistryClaimBuildingsSection"
                'Реестр зданий требований
                RegistryClaimsController.CreateInstance(_currentFolder.View)
            Case "RegistryCreditorBuildingsSection"
                'Реестр зданий кредиторов
                RegistryCreditorBuildingsController.CreateInstance(_currentFolder.View)
            Case "RegistryObjectBuildingsSection"
                'Реестр зданий объектов
                BuildingsController.CreateInstance(_currentFolder.View)

        End Select
    End Sub

    ''' <summary>
    ''' The first call creates the form and shows it modelessly. Later calls reuse the stored
    ''' instance: they restore it if minimized and then give it focus, so no second form is opened.
    ''' </summary>
    Public Sub ShowMainWindow()
        If Me._mainWindow Is Nothing Then
            Me._mainWindow = New ActionTemplateForm()
            Me._mainWindow.Show()
        Else
            If Me._mainWindow.WindowState = FormWindowState.Minimized Then
                Me._mainWindow.WindowState = FormWindowState.Normal
            End If
            Me._mainWindow.Select()
        End If
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the dialog closes, so on the first call this method returns only
    ''' after the user dismisses it. Only later calls reach the restore-and-select branch.
    ''' </summary>
    Public Sub ShowDialogWindow()
        If Me._dialogWindow Is Nothing Then
            Me._dialogWindow = New TemplateListForm()
            Me._dialogWindow.ShowDialog()
        Else
            If Me._dialogWindow.WindowState = FormWindowState.Minimized Then
                Me._dialogWindow.WindowState = FormWindowState.Normal
            End If
            Me._dialogWindow.Select()
        End If
    End Sub

    ''' <summary>
    ''' Closes whichever of the two forms has been created, the dialog first. The fields are not
    ''' cleared afterwards.
    ''' </summary>
    Public Sub CloseWindows()
        If Me._dialogWindow IsNot Nothing Then
            Me._dialogWindow.Close()
        End If
        If Me._mainWindow IsNot Nothing Then
            Me._mainWindow.Close()
        End If

    End Sub
End Class

''' <summary>
''' Grid cell viewer that draws one of three icons chosen by the cell's text.
''' </summary>
Public Class DocumentIconViewer
    Implements Xceed.Grid.ICellViewer

    Private _wordImage As Image
    Private _excelImage As Image
    Private _systemImage As Image

    ''' <summary>
    ''' The images are stored as given. GetFittedHeight and GetFittedWidth dereference the word
    ''' image, so it must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal wordImage As Image, ByVal excelImage As Image, ByVal systemImage As Image)
        Me._wordImage = wordImage
        _excelImage = excelImage
        _systemImage = systemImage
    End Sub

    ''' <summary>
    ''' Every cell gets the word image's height, whichever icon it will actually show.
    ''' </summary>
    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer _
          Implements Xceed.Grid.ICellViewer.GetFittedHeight
        Return _wordImage.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer _
          Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return _wordImage.Width
    End Function

    ''' <summary>
    ''' Any string value returns True, even one matching none of the three keys, in which case
    ''' nothing is drawn. Non-string values, including Nothing, return False.
    ''' </summary>
    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean _
          Implements Xceed.Grid.ICellViewer.PaintCellValue
        If TypeOf cell.Value Is String Then
            If (cell.Value.ToString = "word") Then
                ' The icon is drawn at x = 2 with its own width and is stretched vertically to the
                ' display rectangle's height. For example, a 16-pixel-wide icon in a 20-pixel-high
                ' cell is drawn as 16 by 20.
                e.Graphics.DrawImage(Me._wordImage, 2, e.DisplayRectangle.Y, Me._wordImage.Width, e.DisplayRectangle.Height)
            End If
            If (cell.Value.ToString = "excel") Then
                e.Graphics.DrawImage(Me._excelImage, 2, e.DisplayRectangle.Y, Me._excelImage.Width, e.DisplayRectangle.Height)
            End If

            If (cell.Value.ToString = "system") Then
                e.Graphics.DrawImage(Me._systemImage, 2, e.DisplayRectangle.Y, Me._systemImage.Width, e.DisplayRectangle.Height)
            End If

            Return True
        Else
            Return False
        End If
    End Function
End Class

''' <summary>
''' Grid cell viewer that draws an OK or error icon from the cell's status text and explains the
''' status in a tooltip on hover.
''' </summary>
Public Class TemplateStatusViewer
    Implements Xceed.Grid.ICellViewer

    ''' <summary>
    ''' One tooltip is shared by all cells and is attached to the whole grid control, so it always
    ''' shows the text of the most recently hovered recognized cell.
    ''' </summary>
    Private _toolTip As New ToolTip
    Private _okImage As Image = Nothing
    Private _errorImage As Image = Nothing

    Public Sub New()
        ' Both icons are looked up by file name in the shared icon list. The OK icon also sets the
        ' fitted size of every cell.
        _okImage = OBVEVO.UIBase.IconList.GetImage("file-D.gif")
        _errorImage = OBVEVO.UIBase.IconList.GetImage("file-F.gif")
    End Sub

    ''' <summary>
    ''' Besides returning the size, this hooks the hover handlers onto the cell. Removing them first
    ''' means repeated calls for the same cell leave exactly one subscription each, rather than
    ''' stacking duplicates that would run the tooltip code several times.
    ''' </summary>
    Public Function GetFittedHeight(ByVal cell As Xceed.Grid.Cell, ByVal mode As Xceed.Grid.AutoHeightMode) As Integer Implements Xceed.Grid.ICellViewer.GetFittedHeight
        RemoveHandler cell.MouseEnter, AddressOf Me.ShowStatusToolTip
        RemoveHandler cell.MouseLeave, AddressOf Me.HideStatusToolTip
        AddHandler cell.MouseEnter, AddressOf Me.ShowStatusToolTip
        AddHandler cell.MouseLeave, AddressOf Me.HideStatusToolTip
        Return _okImage.Height
    End Function

    Public Function GetFittedWidth(ByVal cell As Xceed.Grid.Cell) As Integer Implements Xceed.Grid.ICellViewer.GetFittedWidth
        Return _okImage.Width
    End Function

    Public Function PaintCellValue(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell) As Boolean Implements Xceed.Grid.ICellViewer.PaintCellValue
        If TypeOf cell.Value Is String Then
            If (cell.Value.ToString = "ok") Then
                e.Graphics.DrawImage(_okImage, 2, e.DisplayRectangle.Y, _okImage.Width, e.DisplayRectangle.Height)
            End If
            ' Three error codes share one icon, and only the tooltip text tells them apart.
            If (cell.Value.ToString = "error") Or (cell.Value.ToString = "blankerror") Or (cell.Value.ToString = "doubleerror") Then
                e.Graphics.DrawImage(_errorImage, 2, e.DisplayRectangle.Y, _errorImage.Width, e.DisplayRectangle.Height)
            End If
            ' Strings that match no status code draw nothing but still report the cell as painted.
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the tooltip text for the four known status codes and activates it. A Nothing value, or
    ''' any other text, leaves the tooltip's previous text and active state unchanged.
    ''' </summary>
    Private Sub ShowStatusToolTip(ByVal sender As Object, ByVal e As EventArgs)
        If CType(sender, Xceed.Grid.Cell).Value Is Nothing Then Exit Sub
        If (CType(sender, Xceed.Grid.Cell).Value.ToString = "ok") Then
            _toolTip.SetToolTip(CType(sender, Xceed.Grid.Cell).GridControl, "Шаблон найден")
            _toolTip.Active = True
        End If

        If (CType(sender, Xceed.Grid.Cell).Value.ToString = "error") Then
            _toolTip.SetToolTip(CType(sender, Xceed.Grid.Cell).GridControl, "Шаблон не найден на диске")
            _toolTip.Active = True
        End If

        If (CType(sender, Xceed.Grid.Cell).Value.ToString = "blankerror") Then
            _toolTip.SetToolTip(CType(sender, Xceed.Grid.Cell).GridControl, "Шаблон бланка документа не найден на диске")
            _toolTip.Active = True
        End If
        If (CType(sender, Xceed.Grid.Cell).Value.ToString = "doubleerror") Then
            _toolTip.SetToolTip(CType(sender, Xceed.Grid.Cell).GridControl, "Шаблоны документа и его бланка не найдены на диске")
            _toolTip.Active = True
        End If
    End Sub

    ''' <summary>
    ''' Only deactivates the tooltip, so its last text stays set until another recognized cell is
    ''' hovered.
    ''' </summary>
    Private Sub HideStatusToolTip(ByVal sender As Object, ByVal e As EventArgs)
        _toolTip.Active = False
    End Sub
End Class

End Namespace
