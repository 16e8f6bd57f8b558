' Shared WinForms helpers for the claims UI: file dialogs, menus built from controller actions,
' navigation refresh on workspace forms, report export through document templates, and toolbar
' layout. PopulateMenu and PopulateMenuFromActions build ToolStrip items and store each Action in
' the item's Tag. Clicks on those items go through OnMenuItemClick to
' AMABaseController.Instance.DoCommand. UpdateMenuItemStates reads the Tags back to refresh the
' checked and enabled state from the GridViewBase controller. The export methods produce a
' document from a named template and run a GenerationController on it.
Imports System.Drawing.Printing
Imports Xceed.Grid
Imports System.Xml
Imports OBVEVO.Data
Imports System.Runtime.InteropServices
Imports OBVEVO.Common.CS.Reports
Imports OBVEVO.Reports
Imports OBVEVO.Reports.CS.ReportLib
Imports OBVEVO.UIBase
Imports OBVEVO.Common

Namespace CreditorClaims

    Friend NotInheritable Class UiCommandHelper

        ''' <summary>
        ''' The optional argument becomes the dialog's Title, not a proposed file name; the filter
        ''' allows only .xml files.
        ''' </summary>
        Public Shared Function CreateExportSaveDialog(Optional ByVal proposedFileName As String = "Экспорт данных по процедуре") As SaveFileDialog
            Dim dialog As New SaveFileDialog()
            dialog.DefaultExt = "xml"
            dialog.Filter = "Файл xml |*.xml"
            dialog.RestoreDirectory = True
            dialog.Title = proposedFileName
            Return dialog
        End Function

        Private Shared Sub SetupFileDialog(ByVal dialog As FileDialog, ByVal filter As String, ByVal startDirectory As String, ByVal restoreDirectory As Boolean, ByVal defaultExt As String, ByVal title As String)
            dialog.Filter = filter
            dialog.InitialDirectory = startDirectory
            dialog.RestoreDirectory = restoreDirectory
            dialog.DefaultExt = defaultExt
            dialog.Title = title
        End Sub

        ''' <summary>
        ''' Sets the OpenFileDialog-only Multiselect flag, then passes the remaining settings to the
        ''' general FileDialog overload.
        ''' </summary>
        Private Shared Sub SetupFileDialog(ByVal dialog As OpenFileDialog, ByVal multiselect As Boolean, ByVal filter As String, ByVal startDirectory As String, ByVal restoreDirectory As Boolean, ByVal defaultExt As String, ByVal title As String)
            dialog.Multiselect = multiselect
            SetupFileDialog(CType(dialog, FileDialog), filter, startDirectory, restoreDirectory, defaultExt, title)
        End Sub

        Public Shared Function ShowOpenFileDialog(ByVal multiselect As Boolean, ByVal filter As String, ByVal startDirectory As String, ByVal restoreDirectory As Boolean, ByVal defaultExt As String, ByVal title As String) As String()
            Dim FileDialog As New OpenFileDialog
            SetupFileDialog(FileDialog, multiselect, filter, startDirectory, restoreDirectory, defaultExt, title)

            ' Returns Nothing on cancel, so callers must check for it before using the array.
            If FileDialog.ShowDialog() <> DialogResult.OK Then Return Nothing
            ' With single selection, the one chosen name is wrapped in a one-element array, so
            ' callers can treat both modes the same way.
            If Not FileDialog.Multiselect Then Return New String() {FileDialog.FileName}
            Return FileDialog.FileNames
        End Function

        Public Shared Sub PopulateMenu(ByVal menu As ToolStripMenuItem, ByVal controller As GridViewBase)
            PopulateMenuFromActions(menu, CType(controller.ContentPopupActions, IList), controller)
        End Sub

        Public Shared Sub PopulateMenuFromActions(ByVal menu As ToolStripMenuItem, ByVal actions As IList, ByVal controller As GridViewBase)
            ' Clearing first makes a rebuild replace the old items rather than append to them.
            menu.DropDownItems.Clear()
            Dim converter As New KeysConverter
            For Each action As Action In actions
                If action Is Nothing Then Continue For

                ' Actions of type Empty become separators and carry no Tag, so
                ' UpdateMenuItemStates never touches them.
                If action.ActionType = ActionTypes.Empty Then
                    menu.DropDownItems.Add(New ToolStripSeparator)
                    Continue For
                End If

                Dim item As New ToolStripMenuItem(action.Title)
                item.Tag = action
                ' Only leaf actions get a shortcut and a click handler; an action with sub-actions
                ' becomes a submenu built by recursion and runs no command itself.
                If action.SubActions.Count = 0 Then
                    If action.Shortcut <> 0 Then
                        ' A Shortcut of 0 means none; any other value goes through KeysConverter
                        ' as a string.
                        item.ShortcutKeys = CType(converter.ConvertFrom(CStr(action.Shortcut)), Keys)
                    End If
                    AddHandler item.Click, AddressOf OnMenuItemClick
                Else
                    PopulateMenuFromActions(item, CType(action.SubActions, IList), controller)
                End If

                item.Enabled = controller.EnabledCommand(action.Command)
                menu.DropDownItems.Add(item)
            Next
            UpdateMenuItemStates(menu, controller)
        End Sub

        Public Shared Sub UpdateMenuItemStates(ByVal menu As ToolStripMenuItem, ByVal controller As GridViewBase)
            ' OfType excludes separators, and the Tag check skips items that were not built from
            ' an Action.
            For Each item As ToolStripMenuItem In menu.DropDownItems.OfType(Of ToolStripMenuItem)()
                If item.Tag Is Nothing Then Continue For
                Dim action As Action = CType(item.Tag, Action)
                item.Checked = controller.CheckedCommand(action.Command)
                item.Enabled = controller.EnabledCommand(action.Command)
                If action.SubActions.Count > 0 Then UpdateMenuItemStates(item, controller)
            Next
        End Sub

        ''' <summary>
        ''' Does nothing for forms that are not TemplateState2.
        ''' </summary>
        Public Shared Sub ResetNavigationPanel(ByVal form As WorkspaceState)
            If TypeOf form Is TemplateState2 Then
                CType(form, TemplateState2).FormActionTemplate.m_PanelNavigate.RefreshPanel()
            End If
        End Sub

        ''' <summary>
        ''' TemplateState2 forms reload their navigation panel; any other form clears the main
        ''' form's filter instead.
        ''' </summary>
        Public Shared Sub RefreshFormNavigation(ByVal form As WorkspaceState)
            If TypeOf form Is TemplateState2 Then
                CType(form, TemplateState2).FormActionTemplate.m_PanelNavigate.ReloadPanel()
            Else
                form.MainForm.ClearFilter()
            End If
        End Sub

        ''' <summary>
        ''' Adds a zero-size label at the control's top-right corner and anchors the menu to it, so
        ''' the menu opens at that corner. ContextMenu.Show returns only after the menu closes, so
        ''' the label is removed afterwards.
        ''' </summary>
        Public Shared Sub ShowContextMenuAt(ByVal menu As System.Windows.Forms.ContextMenu, ByVal ctrl As System.Windows.Forms.Control, ByVal location As System.Drawing.Point)
            Dim hiddenButton As New Label
            hiddenButton.Size = New Size(0, 0)
            ctrl.Controls.Add(hiddenButton)
            hiddenButton.Location = New Point(ctrl.Width - hiddenButton.Width, 0)
            menu.Show(hiddenButton, New Point(0, 0))
            ctrl.Controls.Remove(hiddenButton)
        End Sub

        ''' <summary>
        ''' Shows a wait cursor while the command of the Action in Tag runs. A failure, including a
        ''' sender that cannot be cast, is reported through Alert.Error, and Finally always restores
        ''' the cursor.
        ''' </summary>
        Private Shared Sub OnMenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
            Cursor.Current = Cursors.WaitCursor
            Try
                Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If item Is Nothing Then Exit Sub
                AMABaseController.Instance.DoCommand(CType(item.Tag, Action).Command)
            Catch exc As Exception
                Alert.Error("Ошибка при вызове команды меню", exc)
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Sub


        ''' <summary>
        ''' isWordFormat selects the template: True gives "common::grid_report_word", False gives
        ''' "common::grid_report".
        ''' </summary>
        Public Shared Sub ExportGridReport(ByVal grid As GridControl, Optional ByVal isWordFormat As Boolean = False)
            Dim context As New CGridContext(grid, isWordFormat)
            Dim hasGroups As Boolean = TypeOf grid.DataSource Is ItemListDS.ItemListDataTable
            Dim templateName As String
            templateName = CStr(IIf(isWordFormat, "common::grid_report_word", "common::grid_report"))
            Dim doc As IDocument = DocumentFactory.TheInstance.Produce(templateName, context)
            Dim controller As New GenerationController(doc, False)
            If hasGroups Then
                context = New CGridContext(grid, isWordFormat)
            End If
            controller.Generate()
        End Sub

        Public Shared Sub ExportHtmlReport(ByVal htmlText As String, ByVal reportTitle As String)
            Dim doc As IDocument = DocumentFactory.TheInstance.Produce("common::html_report_doc", New CRawHtml(htmlText, reportTitle))
            Dim controller As New GenerationController(doc, False)
            controller.Generate()
        End Sub

        ''' <summary>
        ''' Same as ExportHtmlReport, except that the target file name is passed to the
        ''' GenerationController.
        ''' </summary>
        Public Shared Sub ExportHtmlReportToPath(ByVal htmlText As String, ByVal reportTitle As String, ByVal fileName As String)
            Dim doc As IDocument = DocumentFactory.TheInstance.Produce("common::html_report_doc", New CRawHtml(htmlText, reportTitle))
            Dim controller As New GenerationController(doc, False, fileName)
            controller.Generate()
        End Sub

        ''' <summary>
        ''' Tag is declared Shadows, so the stored value is visible only through a TaggedMenuItem
        ''' reference; reading Tag through a plain MenuItem reference gets the base property.
        ''' </summary>
        Public Class TaggedMenuItem
            Inherits System.Windows.Forms.MenuItem

            Public Sub New(ByVal caption As String)
                MyBase.New(caption)
            End Sub

            Private tagValue As Object

            Public Shadows Property Tag() As Object
                Get
                    Return tagValue
                End Get
                Set(ByVal value As Object)
                    tagValue = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Centres the controls named ComboBoxGroup and LabelGroup vertically and right-aligns them
        ''' with a 10-pixel margin. For example, a 400x30 toolbar and a 120x20 combo give Top = 5
        ''' and Left = 270.
        ''' </summary>
        Public Shared Sub LayoutToolBarGroups(ByVal toolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar)
            Dim control As Control
            For Each control In toolbar.Controls
                Select Case control.Name
                    Case "ComboBoxGroup"
                        control.Top = CInt((toolbar.Height - control.Height) / 2)
                        control.Left = toolbar.Width - control.Width - 10
                    Case "LabelGroup"
                        control.Top = CInt((toolbar.Height - control.Height) / 2)
                        ' The label is shifted further left by the integer in its Tag, so Tag must
                        ' convert with CInt. For example, a width of 60 and a Tag of 130 give Left
                        ' = 400-60-10-130 = 200. CInt rounds halves to even, so (30-21)/2 = 4.5
                        ' gives 4.
                        control.Left = toolbar.Width - control.Width - 10 - CInt(control.Tag)
                End Select
            Next
        End Sub
    End Class
End Namespace
