/*
 * Lets a user list, create, edit and delete project groups in an owner-drawn list box, and lets
 * other code subscribe to a refresh callback. LoadGroups reads every group from
 * ProjectGroupService, caches it in list and binds it so the list box's selected value is the
 * group Id; each handler maps that Id back to a cached object. Create and delete check the user's
 * general rights through UserRoleChecker, while edit checks rights for the chosen group. Saves and
 * deletes go through UserAdministration, updates through the service, and each successful change
 * is followed by a reload from the database.
 */
using GARTARO.Domain;
using Api;
using App.Messages;
using App.Reporting2;
using Dialogs;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace App.DocumentScanning
{
    public class ProjectGroupForm : Form
    {
        readonly IDbConnection        db;
        readonly ProjectGroupService projectsService;
        /// <summary>
        /// Last result of GetAllGroups, also used as the list box's DataSource, so handlers look up
        /// the selected group here by its Id.
        /// </summary>
        IList<ProjectGroup> list;
        readonly User user;
        /// <summary>
        /// Performs saves and deletes of groups; reads and updates go through projectsService
        /// instead.
        /// </summary>
        readonly UserAdministration writes;

        /// <summary>
        /// Only builds the controls; db, user and both services stay null.
        /// </summary>
        public ProjectGroupForm()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Both services share the given connection, and user is the account every rights check
        /// below is run against.
        /// </summary>
        public ProjectGroupForm(IDbConnection db, User user)
        {
            this.InitializeComponent();
            this.db = db;
            this.user = user;
            this.projectsService = new ProjectGroupService(db);
            this.writes = new UserAdministration(db);
        }

        private void OnCreateClick(Object sender, EventArgs e)
        {
            // A user without the create right sees the checker's message and no dialog is opened.
            if (!UserRoleChecker.HasAccess(this.user, ProjectGroupRights.Create()))
            {
                MessageBox.Show(UserRoleChecker.GetValidationErrorMessage());
                return;
            }
            ProjectGroupEditDialog form = new ProjectGroupEditDialog();
            DialogResult result = form.ShowDialog();
            if (result == DialogResult.OK)
            {
                String title = form.Title, 
                       description = form.Description;
                // An empty title ends the handler without saving or reloading; the description may
                // be empty.
                if (String.IsNullOrEmpty(title))
                {
                    return;
                }
                // Reloading after the save brings the stored group into list, so later Id lookups
                // can find it.
                writes.SaveProjectGroup(new ProjectGroup() { Title = title, Description = description }, user);
                LoadGroups();
                ReportUploader.GetInstance().Track("Группа проектов", "Группы проектов", "Группа проектов добавлен(а).");
                RaiseRefresh();
            }
        }


        /// <summary>
        /// The delegate field stays null until something subscribes, so it is checked before being
        /// invoked.
        /// </summary>
        private void RaiseRefresh()
        {
            if (refreshRequested != null)
            {
                refreshRequested();
            }
        }

        private void OnEditClick(Object sender, EventArgs e)
        {
            if (groupListBox.SelectedIndex >= 0)
            {
                // ValueMember is "Id", so SelectedValue is the group's Id, unboxed to int; the
                // object itself comes from the cached list.
                int CIndex = (int)groupListBox.SelectedValue;
                ProjectGroup group = list.FirstOrDefault(item => item.Id == CIndex);
                this.EditGroupChecked(group);
            }
            // Reloads even when nothing was selected or the dialog was cancelled.
            LoadGroups();
        }

        private void OnDeleteClick(Object sender, EventArgs e)
        {
            if (groupListBox.SelectedIndex >= 0)
            {
                int CIndex = (int)groupListBox.SelectedValue;
                ProjectGroup group = list.FirstOrDefault(item => item.Id == CIndex);
                // The group whose Id is 1 is refused before any rights check or confirmation
                // prompt.
                if (CIndex == 1)
                {
                    MessageBox.Show(String.Format(@"Невозможно удалить группу проекта ""{0}"".", group.Title));
                    return;
                }
                if (!UserRoleChecker.HasAccess(this.user, ProjectGroupRights.Delete()))
                {
                    MessageBox.Show(UserRoleChecker.GetValidationErrorMessage());
                    return;
                }
                if (MessageBox.Show(String.Format(@"Вы действительно хотите удалить группу проекта ""{0}""?", group.Title),
                        @"Управление группами", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    // A positive result from this call stops the delete and shows the
                    // linked-projects message instead.
                    if (projectsService.AddGroup(group) > 0)
                    {
                        MessageBox.Show(this, String.Format(@"Невозможно удалить группу проекта ""{0}"", есть привязанные проекты.", group.Title),
                            @"Управление группами");
                        return;
                    }
                    // Reached only after the Id check, the delete right, the user's Yes and a
                    // non-positive result above.
                    writes.DeleteProjectGroup(group);
                    ReportUploader.GetInstance().Track("Группа проектов", "Группы проектов", @"Группа проектов удален(а).");
                }

            }
            else
            {
                // With no selection only a hint is shown; the list is still reloaded below.
                MessageBox.Show(@"Выберите группу для удаления.");
            }
            LoadGroups();
        }

        /// <summary>
        /// Draws each row as black title text; a selected row gets a pale yellow fill in place of
        /// the system highlight, because the Selected flag is cleared and a custom back color is
        /// passed in. The cast relies on LoadGroups binding a list of ProjectGroup.
        /// </summary>
        private void OnListDrawItem(Object sender, DrawItemEventArgs e)
        {
            // If the item index is less than 0, don't do anything.
            if (e.Index < 0)
            {
                return;
            }

            // Draw the background, highlighted when it is selected.
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
            {
                // Switch the appearance to signify selection, here the drawn 
                // text will be black on a light background.
                e = new DrawItemEventArgs(
                    e.Graphics,
                    e.Font,
                    e.Bounds,
                    e.Index,
                    e.State ^ DrawItemState.Selected,
                    e.ForeColor,
                    Color.FromArgb(255, 250, 208));
            }

            // Draw the background highlight.
            e.DrawBackground();

            // Get the title of the group to draw.
            string title = ((ProjectGroup)groupListBox.Items[e.Index]).Title;

            // Draw the word's text.
            e.Graphics.DrawString(title, e.Font, Brushes.Black, e.Bounds, StringFormat.GenericDefault);

            // Draw the outline of the selected item.
            e.DrawFocusRectangle();
        }

        /// <summary>
        /// Load runs before the form is first shown: the groups are bound first, then DPI scaling
        /// is applied.
        /// </summary>
        private void OnFormLoad(Object sender, EventArgs e)
        {
            LoadGroups();
            DPIFormSet();
        }

        /// <summary>
        /// Divides the horizontal DPI by 96 to get a scale factor; at 144 DPI that is 1.5, at 96
        /// DPI it is 1 and nothing changes. A form auto-scaled by font or DPI is left as it is.
        /// </summary>
        private void DPIFormSet()
        {
            float dpiForm = 1f;
            float dpiWindows = 96f;
            using (System.Drawing.Graphics graphics = this.CreateGraphics())
            {
                dpiForm = (graphics.DpiX / dpiWindows);
            }
            if (dpiForm == 1f) { return; }
            if (this.AutoScaleMode == AutoScaleMode.Font || this.AutoScaleMode == AutoScaleMode.Dpi) { return; }
            // Auto-scaling is not active here, so the explicit Scale is the only one applied.
            this.AutoScaleMode = AutoScaleMode.None;
            this.Scale(new System.Drawing.SizeF(dpiForm, dpiForm));
        }

        /// <summary>
        /// With OwnerDrawVariable this runs for each item; 4 pixels are added to the list font's
        /// height as spacing, so a 20-pixel font gives 24-pixel rows.
        /// </summary>
        private void OnListMeasureItem(Object sender, MeasureItemEventArgs e)
        {
            // Add the height of the drop down items.
            e.ItemHeight = groupListBox.Font.Height + 4;
        }

        /**
         * Загрузка списка групп проектов
         * и биндинг к listBox
         */
        private void LoadGroups()
        {
            // Replaces the cache and rebinds, so list and the displayed rows always come from the
            // same query.
            list = projectsService.GetAllGroups();
            groupListBox.DataSource = list;
            // Rows are drawn by OnListDrawItem from Title; ValueMember makes SelectedValue the Id
            // the handlers depend on.
            groupListBox.DisplayMember = "Title";
            groupListBox.ValueMember = "Id";
        }

        /// <summary>
        /// Opens the dialog prefilled from group; on OK the new title and description are written
        /// into this same object from list before UpdateGroup stores it. Any exception, including
        /// one raised while showing the dialog, is rethrown wrapped in a new Exception with the
        /// original as InnerException.
        /// </summary>
        private void EditGroup(ProjectGroup group)
        {
            try
            {
                ProjectGroupEditDialog form = new ProjectGroupEditDialog(group);
                DialogResult result = form.ShowDialog();
                if (result == DialogResult.OK)
                {
                    group.Title = form.Title;
                    group.Description = form.Description;
                    this.projectsService.UpdateGroup(group);
                    ReportUploader.GetInstance().Track("Группа проектов", "Группы проектов", "Группа проектов изменен(а).");
                }
            }
            catch (Exception ex)
            {
                throw new Exception(@"Обновление данных группы проектов", ex);
            }
        }

        /// <summary>
        /// Rights are checked for this specific group, unlike create and delete, which check only
        /// the user's general right.
        /// </summary>
        private void EditGroupChecked(ProjectGroup group)
        {
            if (!UserRoleChecker.HasGroupAccess(this.user, group, ProjectGroupRights.Edit()))
            {
                MessageBox.Show(UserRoleChecker.GetValidationErrorMessage());
                return;
            }
            this.EditGroup(group);
        }

        private void OnCloseClick(Object sender, EventArgs e)
        {
            // Cancel tells a caller using ShowDialog that the form closed without a result.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void OnListDoubleClick(Object sender, MouseEventArgs e)
        {
            // Double-clicking a row does the same as the edit button, including the reload
            // afterwards.
            if (groupListBox.SelectedIndex >= 0)
            {
                int CIndex = (int)groupListBox.SelectedValue;
                ProjectGroup group = list.FirstOrDefault(item => item.Id == CIndex);
                this.EditGroupChecked(group);
            }
            LoadGroups();
        }

        #region Код, автоматически созданный конструктором форм Windows

        /// <summary>
        /// Multicast delegate built up by SubscribeRefresh and UnsubscribeRefresh and invoked by
        /// RaiseRefresh after a group is created.
        /// </summary>
        private Action refreshRequested;

        /// <summary>
        /// Adds value without a lock: it combines value with the delegate it read and stores the
        /// result only if the field still holds that delegate; if another thread changed it in
        /// between, CompareExchange returns the newer delegate and the loop retries with it.
        /// </summary>
        public void SubscribeRefresh(Action value)
        {
            Action current = refreshRequested;
            Action handlerCopy;
            do
            {
                handlerCopy = current;
                current = Interlocked.CompareExchange<Action>(ref refreshRequested, (handlerCopy + value), handlerCopy); 
            } while ((Delegate) current != (Delegate) handlerCopy);
        }

        /// <summary>
        /// Same retry loop as SubscribeRefresh, removing value instead; removing a handler that was
        /// never added leaves the delegate unchanged.
        /// </summary>
        public void UnsubscribeRefresh(Action value)
        {
            Action current = refreshRequested;
            Action handlerCopy;
            do
            {
                handlerCopy = current;
                current = Interlocked.CompareExchange<Action>(ref refreshRequested, (handlerCopy - value), handlerCopy); 
            } while ((Delegate) current != (Delegate) handlerCopy);
        }

        /// <summary> 
        /// Требуется переменная конструктора.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// OwnerDrawVariable on the list makes it call OnListMeasureItem and OnListDrawItem;
        /// closeButton is also the AcceptButton, so Enter closes the form.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProjectGroupForm));
            this.topPanel = new Panel();
            this.deleteButton = new Button();
            this.editButton = new Button();
            this.createButton = new Button();
            this.bottomPanel = new Panel();
            this.closeButton = new Button();
            this.groupListBox = new ListBox();
            this.topPanel.SuspendLayout();
            this.bottomPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // ggr
            // 
            this.topPanel.Controls.Add(this.deleteButton);
            this.topPanel.Controls.Add(this.editButton);
            this.topPanel.Controls.Add(this.createButton);
            this.topPanel.Dock = DockStyle.Top;
            this.topPanel.Location = new Point(0, 0);
            this.topPanel.Name = "ggr";
            this.topPanel.Size = new Size(784, 40);
            this.topPanel.TabIndex = 0;
            // 
            // gol
            // 
            this.deleteButton.Location = new Point(204, 8);
            this.deleteButton.Name = "gol";
            this.deleteButton.Size = new Size(75, 24);
            this.deleteButton.TabIndex = 2;
            this.deleteButton.Text = "Удалить";
            this.deleteButton.UseVisualStyleBackColor = true;
            this.deleteButton.Click += new EventHandler(this.OnDeleteClick);
            // 
            // gog
            // 
            this.editButton.Location = new Point(90, 8);
            this.editButton.Name = "gog";
            this.editButton.Size = new Size(108, 24);
            this.editButton.TabIndex = 1;
            this.editButton.Text = "Редактировать";
            this.editButton.UseVisualStyleBackColor = true;
            this.editButton.Click += new EventHandler(this.OnEditClick);
            // 
            // goo
            // 
            this.createButton.Location = new Point(9, 8);
            this.createButton.Name = "goo";
            this.createButton.Size = new Size(75, 24);
            this.createButton.TabIndex = 0;
            this.createButton.Text = "Создать";
            this.createButton.UseVisualStyleBackColor = true;
            this.createButton.Click += new EventHandler(this.OnCreateClick);
            // 
            // ggl
            // 
            this.bottomPanel.Controls.Add(this.closeButton);
            this.bottomPanel.Dock = DockStyle.Bottom;
            this.bottomPanel.Location = new Point(0, 425);
            this.bottomPanel.Name = "ggl";
            this.bottomPanel.Size = new Size(784, 36);
            this.bottomPanel.TabIndex = 1;
            // 
            // ggo
            // 
            this.closeButton.Anchor = ((AnchorStyles) ((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.closeButton.Location = new Point(682, 6);
            this.closeButton.Name = "ggo";
            this.closeButton.Size = new Size(96, 24);
            this.closeButton.TabIndex = 0;
            this.closeButton.Text = "Закрыть";
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new EventHandler(this.OnCloseClick);
            // 
            // ggi
            // 
            this.groupListBox.Dock = DockStyle.Fill;
            this.groupListBox.DrawMode = DrawMode.OwnerDrawVariable;
            this.groupListBox.Font = new Font(@"Courier New", 13F, FontStyle.Regular, GraphicsUnit.Point, ((byte) (204)));
            this.groupListBox.FormattingEnabled = true;
            this.groupListBox.Location = new Point(0, 40);
            this.groupListBox.Margin = new Padding(5, 5, 5, 5);
            this.groupListBox.Name = "ggi";
            this.groupListBox.Size = new Size(784, 385);
            this.groupListBox.TabIndex = 2;
            this.groupListBox.DrawItem += new DrawItemEventHandler(this.OnListDrawItem);
            this.groupListBox.MeasureItem += new MeasureItemEventHandler(this.OnListMeasureItem);
            this.groupListBox.MouseDoubleClick += new MouseEventHandler(this.OnListDoubleClick);
            // 
            // gcf
            // 
            this.AcceptButton = this.closeButton;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(784, 461);
            this.Controls.Add(this.groupListBox);
            this.Controls.Add(this.bottomPanel);
            this.Controls.Add(this.topPanel);
            this.Font = new Font(@"Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte) (204)));
            this.Icon = ((Icon) (resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "gcf";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = @"Группы проектов";
            this.Load += new EventHandler(this.OnFormLoad);
            this.topPanel.ResumeLayout(false);
            this.bottomPanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private Panel topPanel;
        private Panel bottomPanel;
        private Button closeButton;
        private Button deleteButton;
        private Button editButton;
        private Button createButton;
        private ListBox groupListBox;
        #endregion

    }
}
