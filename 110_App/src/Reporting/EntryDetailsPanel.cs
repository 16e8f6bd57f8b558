/*
 * Shows the title and item text of one NamedGroup in two read-only boxes. AttachNotifier
 * subscribes the panel to an EntryListControl: a selection refills the boxes and enables the
 * panel, an operation request hides it, and an entries-changed notice makes it visible again. The
 * selection's IsSelected flag picks the caption and wraps the title in the local marker strings.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using App.Controls2;
using App.Resources;

namespace Reporting
{
    public class EntryDetailsPanel : UserControl
    {
        private TextBox detailsTextBox;

        private System.ComponentModel.Container components;

        private NamedGroup group;

        private Label captionLabel;

        private TextBox titleTextBox;

        private Label detailsLabel;

        private EntryListControl entryList;

        public EntryDetailsPanel()
        {
            // ReadOnly is set after InitializeComponent, and the details text is cleared,
            // replacing the initial text the layout code assigns.
            InitializeComponent();
            titleTextBox.ReadOnly = true;
            detailsTextBox.ReadOnly = true;
            detailsTextBox.Text = string.Empty;
        }

        internal void AttachNotifier(EntryListControl list)
        {
            entryList = list;
            entryList.AddSelectionChanged(ShowDetails);
            entryList.AddOperationRequested(HideDetails);
            entryList.AddEntriesChanged(ShowPanel);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// A null entry leaves both boxes empty, except that a selected null entry still shows the
        /// two markers around an empty title. The details text comes from the group's AppendItems
        /// writing into a fresh builder, and the panel is enabled after every call.
        /// </summary>
        public void ShowDetails(object sender, EntrySelectedEventArgs e)
        {
            group = e.SelectedEntry;
            titleTextBox.Text = group != null ? group.ToString() : string.Empty;
            if (e.IsSelected)
            {
                captionLabel.Text = StringTable.LocalEntryCaption();
                titleTextBox.Text = StringTable.LocalMarker() + titleTextBox.Text;
                titleTextBox.Text += StringTable.LocalMarkerEnd();
            }
            else
            {
                captionLabel.Text = StringTable.EntryCaption();
            }

            System.Text.StringBuilder text = new System.Text.StringBuilder();
            if (group != null) group.AppendItems(text);
            detailsTextBox.Text = group != null ? text.ToString() : string.Empty;
            Enabled = true;
        }

        public void HideDetails(object sender, EntryActionEventArgs e)
        {
            Visible = false;
        }

        public void ShowPanel(object sender, EventArgs e)
        {
            Visible = true;
        }

        private void InitializeComponent()
        {
            detailsTextBox = new TextBox();
            captionLabel = new Label();
            titleTextBox = new TextBox();
            detailsLabel = new Label();
            SuspendLayout();
            detailsTextBox.BackColor = SystemColors.Control;
            detailsTextBox.Enabled = false;
            detailsTextBox.Location = new Point(10, 80);
            detailsTextBox.Multiline = true;
            detailsTextBox.Name = StringTable.DetailsTextBoxName();
            detailsTextBox.Size = new Size(280, 304);
            detailsTextBox.TabIndex = 8;
            detailsTextBox.Text = StringTable.EmptyText();
            captionLabel.FlatStyle = FlatStyle.System;
            captionLabel.Font = new Font(StringTable.CaptionFontName(), 8.25f, FontStyle.Bold,
                GraphicsUnit.Point, ((byte)(204)));
            captionLabel.Location = new Point(10, 10);
            captionLabel.Name = StringTable.CaptionLabelName();
            captionLabel.Size = new Size(203, 23);
            captionLabel.TabIndex = 9;
            titleTextBox.BackColor = SystemColors.Control;
            titleTextBox.Enabled = false;
            titleTextBox.Location = new Point(10, 33);
            titleTextBox.Name = StringTable.TitleTextBoxName();
            titleTextBox.Size = new Size(280, 21);
            titleTextBox.TabIndex = 10;
            titleTextBox.Text = StringTable.EmptyText();
            detailsLabel.FlatStyle = FlatStyle.System;
            detailsLabel.Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Bold,
                GraphicsUnit.Point, ((byte)(204)));
            detailsLabel.Location = new Point(10, 63);
            detailsLabel.Name = StringTable.DetailsLabelName();
            detailsLabel.Size = new Size(104, 24);
            detailsLabel.TabIndex = 11;
            detailsLabel.Text = StringTable.DetailsLabelText();
            Controls.Add(titleTextBox);
            Controls.Add(captionLabel);
            Controls.Add(detailsTextBox);
            Controls.Add(detailsLabel);
            Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Regular,
                GraphicsUnit.Point, ((byte)(204)));
            Name = StringTable.EntryDetailsPanelName();
            Size = new Size(300, 400);
            ResumeLayout(false);
        }
    }
}
