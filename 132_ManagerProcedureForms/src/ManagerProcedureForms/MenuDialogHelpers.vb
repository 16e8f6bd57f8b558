' Static helpers for the procedure forms' menus, file dialogs, navigation panel, toolbar layout
' and report export. PopulateMenuItems builds a ToolStrip drop-down tree from a list of actions
' and stores each action in its item's Tag. UpdateMenuState later reads those tags back to refresh
' checked and enabled state from the controller, and OnMenuItemClick reads the tag to run the
' action's command. The report exports each produce a document from DocumentFactory by key and
' hand it to a GenerationController.
Imports OBVEVO.Common.CS.Reports
Imports OBVEVO.Reports
Imports OBVEVO.Reports.CS.ReportLib
Imports Xceed.Grid
Imports OBVEVO.Common

Namespace ManagerProcedureForms
Friend NotInheritable Class MenuDialogHelpers

    Public Shared Function CreateExportSaveDialog(Optional ByVal title As String = "Экспорт данных по процедуре") As SaveFileDialog
        ' The dialog is only created and configured here; showing it and reading its FileName is
        ' left to the caller.
        Return New SaveFileDialog() With {.DefaultExt = "xml", .Filter = "Файл xml |*.xml", .RestoreDirectory = True, .Title = title}
    End Function


    ''' <summary>
    ''' Takes the FileDialog base type, so open and save dialogs can share this setup of their
    ''' common properties.
    ''' </summary>
    Private Shared Sub ConfigureFileDialog(ByVal d As FileDialog, ByVal filter As String, ByVal initialDirectory As String, ByVal restoreDirectory As Boolean,
                  ByVal defaultExt As String, ByVal title As String)
        d.Filter = filter
        d.InitialDirectory = initialDirectory
        d.RestoreDirectory = restoreDirectory
        d.DefaultExt = defaultExt
        d.Title = title
    End Sub

    ''' <summary>
    ''' Multiselect exists only on OpenFileDialog, so this overload sets it and then passes the same
    ''' dialog to the FileDialog overload for the rest.
    ''' </summary>
    Private Shared Sub ConfigureFileDialog(ByVal d As OpenFileDialog, ByVal multiselect As Boolean, ByVal filter As String,
                  ByVal initialDirectory As String, ByVal restoreDirectory As Boolean,
                  ByVal defaultExt As String, ByVal title As String)
        d.Multiselect = multiselect
        ConfigureFileDialog(d, filter, initialDirectory, restoreDirectory, defaultExt, title)
    End Sub

    ''' <summary>
    ''' Открыть диалоговое окно выбора файла.
    ''' </summary>
    ''' <returns>
    ''' Список имён выбранных файлов. Пустая ссылка, если выбор не сделан.
    ''' </returns>
    Public Shared Function ShowOpenFileDialog( _
    ByVal multiselect As Boolean, ByVal filter As String, ByVal initialDirectory As String, ByVal restoreDirectory As Boolean, _
    ByVal defaultExt As String, ByVal title As String) As String()

        Dim dialog As New OpenFileDialog
        ConfigureFileDialog(dialog, multiselect, filter, initialDirectory, restoreDirectory, defaultExt, title)
        ' Any result other than OK, such as Cancel, returns Nothing rather than an empty array, so
        ' callers must test for Nothing.
        If dialog.ShowDialog() <> DialogResult.OK Then
            Return Nothing
        End If

        ' With single selection the one file is still wrapped in an array, so callers handle both
        ' modes the same way.
        If Not dialog.Multiselect Then
            Return New String() {dialog.FileName}
        End If

        Return dialog.FileNames
    End Function

    ''' <summary>
    ''' Добавить список действий к пункту меню.
    ''' </summary>
    ''' <param name="menuItem">Пункт меню, к которому добавляется список команд.</param>
    ''' <para name="controller">Контроллер, которому принадлежат команды.</para>
    Public Shared Sub PopulateMenu(ByVal menuItem As ToolStripMenuItem, ByVal controller As GridViewBase)
        ' The controller's ContentPopupActions list is used as the source of the items.
        PopulateMenuItems(menuItem, controller.ContentPopupActions, controller)
    End Sub

    ''' <summary>
    ''' Добавить список действий к пункту меню.
    ''' </summary>
    ''' <param name="menuItem">Пункт меню, к которому добавляется список команд.</param>
    ''' <para name="controller">Контроллер, которому принадлежат команды.</para>
    ''' <para name="aList">Список команд для добавления.</para>
    Public Shared Sub PopulateMenuItems(ByVal menuItem As ToolStripMenuItem,
                 ByVal aList As IList, ByVal controller As GridViewBase)

        ' Clearing first makes repeated calls rebuild the drop-down instead of appending to it.
        menuItem.DropDownItems.Clear()

        Dim converter As New KeysConverter()

        Dim action As OBVEVO.UIBase.Action
        For Each action In aList
            ' Null entries are skipped and produce no item.
            If action Is Nothing Then
                Continue For
            End If
            If action.ActionType = OBVEVO.UIBase.ActionTypes.Empty Then
                ' An Empty action becomes a separator with no Tag, so UpdateMenuState's OfType
                ' filter never visits it.
                menuItem.DropDownItems.Add(New ToolStripSeparator())
                Continue For
            End If
            Dim m As New ToolStripMenuItem(action.Title)
            ' The action kept in Tag is what UpdateMenuState and OnMenuItemClick read back later.
            m.Tag = action
            ' Only leaf actions get a shortcut and a click handler. An action with sub-actions
            ' becomes a submenu filled by recursion, so clicking the parent runs no command.
            If action.SubActions.Count = 0 Then
                If action.Shortcut <> 0 Then
                    ' A Shortcut of zero means none. Any other value is turned into a string and
                    ' parsed by KeysConverter, so its string form must be one that KeysConverter
                    ' accepts.
                    m.ShortcutKeys = CType(converter.ConvertFrom(CStr(action.Shortcut)), Keys)
                End If
                AddHandler m.Click, AddressOf OnMenuItemClick
            Else
                PopulateMenuItems(m, action.SubActions, controller)
            End If
            ' Enabled is set here as each item is built, but UpdateMenuState at the end sets it
            ' again, together with Checked, for the whole tree.
            m.Enabled = controller.EnabledCommand(action.Command)
            menuItem.DropDownItems.Add(m)
        Next

        ' Each recursive call also ends here, so nested levels are refreshed once by their own
        ' call and again by every enclosing level.
        UpdateMenuState(menuItem, controller)
    End Sub


    ''' <summary>
    ''' Синхронизировать состояние отмеченности.
    ''' </summary>
    ''' <param name="menuItem">Пункт меню.</param>
    ''' <para name="controller">Контроллер, которому принадлежат команды.</para>
    Public Shared Sub UpdateMenuState(ByVal menuItem As ToolStripMenuItem, ByVal controller As GridViewBase)
        Dim m As ToolStripMenuItem

        ' OfType skips separators, and the Tag test skips items that were not built from an
        ' action.
        For Each m In menuItem.DropDownItems.OfType(Of ToolStripMenuItem)()
            If m.Tag IsNot Nothing Then
                Dim action As OBVEVO.UIBase.Action = CType(m.Tag, OBVEVO.UIBase.Action)
                m.Checked = controller.CheckedCommand(action.Command)
                m.Enabled = controller.EnabledCommand(action.Command)
                If action.SubActions.Count > 0 Then
                    UpdateMenuState(m, controller)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Показать панель навигации.
    ''' </summary>
    ''' <param name="form">Форма.</param>
    Public Shared Sub ShowNavigationPanel(ByVal form As WorkspaceState)
        ' Only a TemplateFormState has this navigation panel; for any other form, Show does
        ' nothing.
        Dim editForm As TemplateFormState = TryCast(form, TemplateFormState)
        If editForm IsNot Nothing Then
            editForm.FormActionTemplate.m_PanelNavigate.ShowPanel()
        End If
    End Sub

    ''' <summary>
    ''' Переключить панель навигации.
    ''' </summary>
    ''' <param name="form">Форма.</param>
    Public Shared Sub ToggleNavigationPanel(ByVal form As WorkspaceState)
        Dim editForm As TemplateFormState = TryCast(form, TemplateFormState)
        If editForm IsNot Nothing Then
            editForm.FormActionTemplate.m_PanelNavigate.TogglePanel()
        Else
            ' Unlike ShowNavigationPanel, toggling falls back to the main form's navigation panel
            ' for other workspace states.
            form.MainForm.ToggleNavigationPanel()
        End If
    End Sub

    ''' <summary>
    ''' Открыть контекстное меню в окне браузера.
    ''' </summary>
    Public Shared Sub ShowContextMenuAt(ByVal contextMenu As ContextMenu, ByVal control As Control, ByVal point As Point)
        ' A zero-size label acts as an invisible anchor, so the menu opens at the control's
        ' top-right corner.
        Dim contextMenuHost As New System.Windows.Forms.Label()
        contextMenuHost.Size = New Size(0, 0)
        control.Controls.Add(contextMenuHost)
        ' With a width of 0, the anchor's X equals the control's width: a 300-pixel-wide control
        ' puts it at (300, 0).
        contextMenuHost.Location = New Point(control.Width - contextMenuHost.Width, 0)
        contextMenu.Show(contextMenuHost, New Point(0, 0))
        ' The anchor label is removed again once Show returns.
        control.Controls.Remove(contextMenuHost)
    End Sub

    ''' <summary>
    ''' Обработчик события выбора элемента меню.
    ''' </summary>
    ''' <param name="sender">Элемент меню, на котором произошло выбор или переключение состояния.</param>
    ''' <param name="e">Данные события.</param>
    Private Shared Sub OnMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The wait cursor is restored in Finally, whether the command succeeds or throws.
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim m As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            If Not m Is Nothing Then
                ' The command goes through the shared AMABaseController instance, not the
                ' controller passed to PopulateMenuItems.
                OBVEVO.UIBase.AMABaseController.Instance.DoCommand(CType(m.Tag, OBVEVO.UIBase.Action).Command)
            End If
        Catch ex As Exception
            ' Exceptions are shown to the user and are not rethrown, so a failing command does not
            ' leave the click handler.
            OBVEVO.Common.Alert.Error("Ошибка при вызове команды меню", ex, Nothing)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Сгенерировать отчёт по содержимому GridControl.
    ''' </summary>
    ''' <param name="grid">GridControl.</param>
    ''' <param name="pourApply">Сформировать отчёт в Word.</param>
    Public Shared Sub ExportGridReport(ByVal grid As GridControl, Optional ByVal pourApply As Boolean = False)
        'генерируем отчет по текущему состоянию таблицы
        Dim newGridContext As CGridContext = New CGridContext(grid, pourApply)
        ' The data source type is checked before the document is produced.
        Dim isItemListDS As Boolean = TypeOf grid.DataSource Is OBVEVO.Data.ItemListDS.ItemListDataTable
        ' pourApply picks the Word report key; otherwise the plain grid report key is used.
        Dim doc As IDocument = DocumentFactory.TheInstance.Produce(CStr(IIf(pourApply, "common::grid_report_word", "common::grid_report")), newGridContext)
        Dim gc As New GenerationController(doc, False)
        If isItemListDS Then
            newGridContext = New CGridContext(grid, pourApply)
        End If
        ' Generation runs only after the document and its controller are both built.
        gc.Generate()
    End Sub

    ''' <summary>
    ''' Мы получили html код с сервера и мы его просто просто выводим.
    ''' </summary>
    Public Shared Sub ExportHtmlReport(ByVal html As String, ByVal name As String)
        ' The raw HTML and its name are wrapped in CRawHtml and produced under the HTML report
        ' key.
        Dim doc As IDocument = DocumentFactory.TheInstance.Produce("common::html_report_doc", New CRawHtml(html, name))
        Dim gc As New GenerationController(doc, False)
        gc.Generate()
    End Sub

    ''' <summary>
    ''' Мы получили html код с сервера и мы его просто просто выводим.
    ''' </summary>
    Public Shared Sub ExportHtmlReportToFile(ByVal html As String, ByVal name As String, ByVal isFileName As String)
        Dim doc As IDocument = DocumentFactory.TheInstance.Produce("common::html_report_doc", New CRawHtml(html, name))
        ' Same as ExportHtmlReport, except that the third constructor argument passes the target
        ' file name.
        Dim gc As New GenerationController(doc, False, isFileName)
        gc.Generate()
    End Sub

    ''' <summary>
    ''' Positions two named controls on the bar. ComboBoxGroup is centred vertically with a 10-pixel
    ''' right margin; for example, bar 500x30 and control 100x20 give Top 5 and Left 390. LabelGroup
    ''' is moved further left by the integer in its Tag: width 60 and Tag 120 give Left
    ''' 500-60-10-120=310. Its Tag must convert to Integer.
    ''' </summary>
    Public Shared Sub LayoutToolBarControls(ByVal bar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar)
        For Each control As Control In bar.Controls
            Select Case control.Name
                Case "ComboBoxGroup"
                    control.Top = CInt((bar.Height - control.Height) / 2)
                    control.Left = bar.Width - control.Width - 10
                Case "LabelGroup"
                    control.Top = CInt((bar.Height - control.Height) / 2)
                    control.Left = bar.Width - control.Width - 10 - CInt(control.Tag)
            End Select
        Next
    End Sub

#Region " Меню "

    ''' <summary>
    ''' A MenuItem that carries an arbitrary object in Tag, backed by the tagValue field.
    ''' </summary>
    Public Class TaggedMenuItem : Inherits MenuItem

        Private tagValue As Object

        Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub

        Public Property Tag() As Object
            Get
                Return tagValue
            End Get
            Set(ByVal value As Object)
                tagValue = value
            End Set
        End Property

    End Class

#End Region

End Class
End Namespace
