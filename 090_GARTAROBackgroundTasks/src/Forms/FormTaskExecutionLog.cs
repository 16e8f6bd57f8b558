/*
 * Shows one background task's execution log in a read-only dialog. The public constructor stores
 * the task info, and on Load the title, the context menu and the text are filled from it, with one
 * "date - text" line per entry returned by GetTaskDetails. The context menu works on the log text
 * box, and the copy button puts the whole text on the clipboard.
 */
using OBVEVO.Domain.BackgroundTasks;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace GARTARO.BackgroundTasks.Forms
{
    public partial class FormTaskExecutionLog : Form
    {
        #region consts

        private const string FormTitle = "Журнал выполнения по задаче";

        #endregion

        private readonly BackgroundTasksInfo _backgroundTasksInfo;

        /// <summary>
        /// Parameterless and private, so a form can only be created through the constructor that
        /// takes a task info; it builds the controls from the designer part.
        /// </summary>
        private FormTaskExecutionLog()
        {
            InitializeComponent();
        }

        public FormTaskExecutionLog(BackgroundTasksInfo backgorundInfo) : this()
        {
            _backgroundTasksInfo = backgorundInfo;
        }

        private string GetFormTitle()
        {
            // The title is the constant, a space and the task name; for task types without a name
            // the title ends in that space.
            return FormTitle + " " + GetTaskName();
        }

        private string GetTaskName()
        {
            // Only the two operation types listed have names; every other type yields an empty
            // string.
            switch (_backgroundTasksInfo.TaskOperationType)
            {
                case TaskOperationType.GenerationReportAU:
                    return "Генерация отчетов";
                case TaskOperationType.SendingReportToCreditorsViaEmail:
                    return "Отправка отчетов";
                default:
                    return string.Empty;
            }
        }

        private void FormTaskExecutionLog_Load(object sender, EventArgs e)
        {
            Text = GetFormTitle();
            InitContextMenu();
            foreach (var itemLog in _backgroundTasksInfo.GetTaskDetails())
            {
                // Each entry becomes a line such as "<MessageDate> - <MessageText>" followed by a
                // newline, so the last line also ends with one.
                textTaskExecutionLog.AppendText($"{string.Format("{0} - {1}", itemLog.MessageDate, itemLog.MessageText)}{Environment.NewLine}");
            }
        }

        private void InitContextMenu()
        {
            ContextMenuStrip myMenu = new ContextMenuStrip();

            var itemUndo =
                new ToolStripMenuItem("Отменить", null, (s, e) => textTaskExecutionLog.Undo());

            var itemCut =
                new ToolStripMenuItem("Вырезать", null, (s, e) => textTaskExecutionLog.Cut());

            var itemCopy =
                new ToolStripMenuItem("Копировать", null, (s, e) => textTaskExecutionLog.Copy());

            var itemPaste =
                new ToolStripMenuItem("Вставить", null, (s, e) => textTaskExecutionLog.Paste());

            var itemDelete =
                new ToolStripMenuItem("Удалить", null, (s, e) => textTaskExecutionLog.SelectedText = string.Empty);

            var itemSelectAll =
                new ToolStripMenuItem("Выделить все", null, (s, e) => textTaskExecutionLog.SelectAll());

            myMenu.Items.Add(itemUndo);
            myMenu.Items.Add(new ToolStripSeparator());
            myMenu.Items.Add(itemCut);
            myMenu.Items.Add(itemCopy);
            myMenu.Items.Add(itemPaste);
            myMenu.Items.Add(itemDelete);
            myMenu.Items.Add(new ToolStripSeparator());
            myMenu.Items.Add(itemSelectAll);

            // Enabled states are recomputed each time the menu opens. The designer makes the box
            // read-only, so Cut, Paste and Delete stay disabled, Copy needs a selection and Undo
            // needs CanUndo.
            myMenu.Opening += (s, e) =>
            {
                var hasSelection = textTaskExecutionLog.SelectionLength > 0;
                var isEditable = !textTaskExecutionLog.ReadOnly;

                itemUndo.Enabled = textTaskExecutionLog.CanUndo;
                itemCut.Enabled = hasSelection && isEditable;
                itemCopy.Enabled = hasSelection;
                itemPaste.Enabled = isEditable && Clipboard.ContainsText();
                itemDelete.Enabled = hasSelection && isEditable;
            };

            textTaskExecutionLog.ContextMenuStrip = myMenu;
            textTaskExecutionLog.MouseDown += (s, e) =>
            {
                // On a right click the box first takes focus, then the menu is shown at the click
                // point inside the box.
                if (e.Button == MouseButtons.Right)
                {
                    textTaskExecutionLog.Focus();
                    myMenu.Show(textTaskExecutionLog, e.Location);
                }
            };
        }

        /// <summary>
        /// Copies the whole log, not the selection. An empty log copies nothing.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(textTaskExecutionLog.Text))
                return;
            Clipboard.SetText(textTaskExecutionLog.Text);
        }
    }
}
