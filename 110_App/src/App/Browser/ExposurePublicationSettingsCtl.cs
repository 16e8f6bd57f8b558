/*
 * Builds the exposure tab: drop-down lists for category and stage, plus classification and
 * recipient link views, and moves their values to and from a Данные_вкладки_экспозиция_объекта_КМ
 * object. ExposureTabView fills both lists in its constructor, forwards stage changes to
 * _StageChanged subscribers, and delegates the nested data to ClassificationView and
 * RecipientsView. RecipientsView keeps its own ExposureRecipients instance and edits it through
 * RecipientsDialog, sharing its settings object with that dialog.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using gartaro.datamart;
using App.Bridge;
using App.Resources;

namespace App.Browser
{
    public class ExposureTabView : UserControl, IExposureDataSink
    {
        /// <summary>
        /// Backing delegate for _StageChanged; it stays null until a handler is added.
        /// </summary>
        private Action<string> stageChangedHandler;

        public event Action<string> _StageChanged
        {
            add { stageChangedHandler += value; }
            remove { stageChangedHandler -= value; }
        }

        private IContainer components = null;
        private ComboBox stageComboBox;
        private Label stageLabel;
        private ComboBox categoryComboBox;
        private Label categoryLabel;
        private Label recipientsLabel;
        private ClassificationView classificationView;
        private Label classificationLabel;
        public RecipientsView recipientsView;

        private void OnStageSelectedIndexChanged(object sender, EventArgs e)
        {
            if (stageChangedHandler!=null)
	        {
                string stage = string.Empty;
                // SelectedIndex -1 means nothing is chosen, so subscribers then get an empty
                // string rather than null.
                if (stageComboBox.SelectedIndex!=-1)
                {
                    Int32 index = stageComboBox.SelectedIndex;
                    stage = stageComboBox.Items[index].ToString();
                }
                stageChangedHandler(stage);
	        }
        }
        public ExposureTabView()
        {
            // Anchors and list contents are applied after InitializeComponent because the controls
            // do not exist before it runs.
            InitializeComponent();
            recipientsView.BorderStyle = BorderStyle.None;
            recipientsView.Anchor |= AnchorStyles.Right;
            classificationView.Anchor |= AnchorStyles.Bottom | AnchorStyles.Right;
            categoryComboBox.Anchor |= AnchorStyles.Right;
            stageComboBox.Anchor = stageComboBox.Anchor | AnchorStyles.Right;
            Категория_ОбъектаКМ_для_экспозиции.FillComboBox(categoryComboBox);
            Стадия_экспозиции_ОбъектаКМ.FillComboBox(stageComboBox);
        }
        protected override void Dispose(Boolean disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            this.stageComboBox = new System.Windows.Forms.ComboBox();
            this.stageLabel = new System.Windows.Forms.Label();
            this.categoryComboBox = new System.Windows.Forms.ComboBox();
            this.categoryLabel = new System.Windows.Forms.Label();
            this.recipientsLabel = new System.Windows.Forms.Label();
            this.classificationLabel = new System.Windows.Forms.Label();
            this.classificationView = new App.Browser.ClassificationView();
            this.recipientsView = new App.Browser.RecipientsView();
            this.SuspendLayout();
            // 
            // stageComboBox
            // 
            this.stageComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.stageComboBox.FormattingEnabled = true;
            this.stageComboBox.Location = new System.Drawing.Point(172, 44);
            this.stageComboBox.Name = StringTable.dTr();
            this.stageComboBox.Size = new System.Drawing.Size(292, 21);
            this.stageComboBox.TabIndex = 15;
            this.stageComboBox.SelectedIndexChanged += new System.EventHandler(this.OnStageSelectedIndexChanged);
            // 
            // stageLabel
            // 
            this.stageLabel.AutoSize = true;
            this.stageLabel.Location = new System.Drawing.Point(3, 47);
            this.stageLabel.Name = StringTable.dTS();
            this.stageLabel.Size = new System.Drawing.Size(163, 13);
            this.stageLabel.TabIndex = 14;
            this.stageLabel.Text = StringTable.dTs();
            // 
            // categoryComboBox
            // 
            this.categoryComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.categoryComboBox.FormattingEnabled = true;
            this.categoryComboBox.Location = new System.Drawing.Point(172, 7);
            this.categoryComboBox.Name = StringTable.dTT();
            this.categoryComboBox.Size = new System.Drawing.Size(292, 21);
            this.categoryComboBox.TabIndex = 13;
            // 
            // categoryLabel
            // 
            this.categoryLabel.AutoSize = true;
            this.categoryLabel.Location = new System.Drawing.Point(3, 10);
            this.categoryLabel.Name = StringTable.dTt();
            this.categoryLabel.Size = new System.Drawing.Size(123, 13);
            this.categoryLabel.TabIndex = 12;
            this.categoryLabel.Text = StringTable.dTU();
            // 
            // recipientsLabel
            // 
            this.recipientsLabel.AutoSize = true;
            this.recipientsLabel.Location = new System.Drawing.Point(3, 83);
            this.recipientsLabel.Name = StringTable.dTu();
            this.recipientsLabel.Size = new System.Drawing.Size(281, 13);
            this.recipientsLabel.TabIndex = 11;
            this.recipientsLabel.Text = StringTable.dTV();
            // 
            // classificationLabel
            // 
            this.classificationLabel.AutoSize = true;
            this.classificationLabel.Location = new System.Drawing.Point(3, 159);
            this.classificationLabel.Name = StringTable.dTv();
            this.classificationLabel.Size = new System.Drawing.Size(283, 13);
            this.classificationLabel.TabIndex = 9;
            this.classificationLabel.Text = StringTable.dTW();
            // 
            // classificationView
            // 
            this.classificationView.AutoScroll = true;
            this.classificationView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.classificationView.Location = new System.Drawing.Point(15, 175);
            this.classificationView.Name = StringTable.dTw();
            this.classificationView.Size = new System.Drawing.Size(449, 112);
            this.classificationView.TabIndex = 10;
            // 
            // recipientsView
            // 
            this.recipientsView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.recipientsView.Location = new System.Drawing.Point(15, 99);
            this.recipientsView.Name = StringTable.dTX();
            this.recipientsView.Size = new System.Drawing.Size(449, 49);
            this.recipientsView.TabIndex = 8;
            // 
            // ExposureTabView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.stageComboBox);
            this.Controls.Add(this.stageLabel);
            this.Controls.Add(this.categoryComboBox);
            this.Controls.Add(this.categoryLabel);
            this.Controls.Add(this.recipientsLabel);
            this.Controls.Add(this.classificationView);
            this.Controls.Add(this.classificationLabel);
            this.Controls.Add(this.recipientsView);
            this.MinimumSize = new System.Drawing.Size(400, 250);
            this.Name = StringTable.dTx();
            this.Size = new System.Drawing.Size(469, 300);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        public void LoadFrom(Данные_вкладки_экспозиция_объекта_КМ data)
        {
            // Assigning the stage selection can raise SelectedIndexChanged, so _StageChanged
            // subscribers may run during loading.
            categoryComboBox.SelectedItem = data.Категория;
            stageComboBox.SelectedItem = data.Стадия;
            classificationView.SetClassifications(data.КлассификацияЕФРСБ);
            recipientsView.LoadRecipients(data.Круг_лиц_с_доступом);
        }

        public void SaveTo(Данные_вкладки_экспозиция_объекта_КМ data)
        {
            // An empty selection is stored as null, not as an empty string.
            data.Категория = categoryComboBox.SelectedItem == null ? null : categoryComboBox.SelectedItem.ToString();
            data.Стадия = stageComboBox.SelectedItem == null ? null : stageComboBox.SelectedItem.ToString();
            classificationView.CopyClassificationsTo(data.КлассификацияЕФРСБ);
            recipientsView.SaveRecipients(data.Круг_лиц_с_доступом);
        }

        /// <summary>
        /// The interface's Save reads data into the controls, and SaveBatch below writes the
        /// controls into data.
        /// </summary>
        void IExposureDataSink.Save(Данные_вкладки_экспозиция_объекта_КМ data)
        {
            LoadFrom(data);
        }

        void IExposureDataSink.SaveBatch(Данные_вкладки_экспозиция_объекта_КМ data)
        {
            SaveTo(data);
        }
    }

    public class RecipientsView : UserControl, IExposureNotifier
    {
        private String defaultText;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.LinkLabel selectionLink;
        public Exposure_settings settings = new Exposure_settings();

        public RecipientsView()
        {
            InitializeComponent();
            // Trimmed designer text, restored whenever there are no recipients.
            defaultText = selectionLink.Text.Trim();
        }

        private ExposureRecipients recipients = new ExposureRecipients();
        public void LoadRecipients(ExposureRecipients source)
        {
            // CopyFrom fills the view's private instance here; SaveRecipients calls it with the
            // arguments swapped to write data out.
            ExposureRecipients.CopyFrom(source, recipients);
            UpdateText();
        }
        public void SaveRecipients(ExposureRecipients target)
        {
            ExposureRecipients.CopyFrom(recipients, target);
            UpdateText();
        }

        void IExposureNotifier.Notify(ExposureRecipients source)
        {
            LoadRecipients(source);
        }

        void IExposureNotifier.NotifyBatch(ExposureRecipients target)
        {
            SaveRecipients(target);
        }

        private void UpdateText()
        {
            if (recipients.HasNoRecipients())
            {
                selectionLink.Text = defaultText;
            }
            else
            {
                List<String> names = new List<String>();
                // The all-recipients label comes first, then each selected name, so ToAll plus two
                // selections gives three joined entries.
                if (recipients.ToAll)
                    names.Add(StringTable.dTY());
                if (recipients.ToSelectedPro)
                    foreach (ExposureRecipientPro pro in recipients.SelectedPro)
                        names.Add(pro.name);
                selectionLink.Text = String.Join(StringTable.LocalText487(), names.ToArray());
            }
            // The link area is stretched over the whole text so any part of it is clickable; this
            // is skipped when the text is empty.
            if (!String.IsNullOrEmpty(selectionLink.Text))
                selectionLink.LinkArea = new LinkArea(0, selectionLink.Text.Length);
        }

        private void OnLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (RecipientsDialog dialog = new RecipientsDialog())
            {
                // The dialog receives this view's settings object itself, not a copy.
                dialog.settings = settings;
                dialog.LoadRecipients(recipients);
                DialogResult result = dialog.ShowDialog(this);
                // Only OK writes the dialog's choice back into recipients and refreshes the text.
                if (DialogResult.OK == result)
                {
                    dialog.SaveRecipients(recipients);
                    UpdateText();
                }
            }
        }

        protected override void Dispose(Boolean disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            this.selectionLink = new System.Windows.Forms.LinkLabel();
            this.SuspendLayout();
            // 
            // selectionLink
            // 
            this.selectionLink.AutoEllipsis = true;
            this.selectionLink.AutoSize = true;
            this.selectionLink.Location = new System.Drawing.Point(0, 0);
            this.selectionLink.MaximumSize = new System.Drawing.Size(150, 0);
            this.selectionLink.Name = StringTable.dTy();
            this.selectionLink.Size = new System.Drawing.Size(137, 26);
            this.selectionLink.TabIndex = 0;
            this.selectionLink.TabStop = true;
            this.selectionLink.Text = StringTable.dTZ();
            this.selectionLink.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnLinkClicked);
            // 
            // RecipientsView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.selectionLink);
            this.Name = StringTable.dTz();
            this.Resize += new System.EventHandler(this.OnResize);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void OnResize(object sender, EventArgs e)
        {
            System.Drawing.Size size = Size;
            // Keeps the link inside the control: a 449 by 49 view limits it to 419 by 47.
            selectionLink.MaximumSize = new System.Drawing.Size(size.Width - 30, size.Height - 2);
        }

    }
}
