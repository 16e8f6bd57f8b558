/*
 * Puts three captions beside a TextFieldGroup and exposes that group through IFormCommands and the
 * load and save calls. Each call goes straight to FieldPanel and from there to its FieldBinder.
 * The labels sit at y 4, 28 and 52, four pixels below the group's boxes at 0, 24 and 48. The group
 * starts at x 100, leaving the captions room on its left.
 */
using System.ComponentModel;
using System.Windows.Forms;
using App.Forms3;
using App.Adapters2;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    public class LabeledFieldPanel : UserControl, IFormCommands
    {
        #region fMemberVariables
        private Label firstLabel;
        private Label secondLabel;
        private Label thirdLabel;
        /// <summary>
        /// Public, so callers can reach the group, and through its Binder the boxes, directly.
        /// </summary>
        public TextFieldGroup FieldPanel;

        private Container components;

        #endregion
        #region - - - Construction - - -
        public LabeledFieldPanel()
        {
            this.InitializeComponent();
        }

        #endregion

        #region - - - Properties - - -

        /// <summary> 
        /// read only Flag
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void SetReadOnly(bool b)
        {
            this.FieldPanel.Configure(b);
        }

        /// <summary>
        /// Passing true makes the fields read-only, through SetReadOnly and
        /// TextFieldGroup.Configure.
        /// </summary>
        void IFormCommands.SetEnabled(bool b)
        {
            this.SetReadOnly(b);
        }

        [System.Runtime.CompilerServices.SpecialName]
        public bool IsEnabled()
        {
            return this.FieldPanel.IsEnabled();
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetVisible(bool b)
        {
            this.FieldPanel.SetVisible(b);
        }

        #endregion

        #region - - - Load and Save - - -
        public void LoadValues(IFieldItem item)
        {
            this.FieldPanel.LoadValues(item);
        }

        public void LoadRecord(IReportable2 record)
        {
            this.FieldPanel.LoadRecord(record);
        }

        public void SaveValues(IFieldItem item)
        {
            this.FieldPanel.SaveValues(item);
        }

        #endregion
        #region - - - Component Designer generated code - - -
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.firstLabel = new Label();
            this.secondLabel = new Label();
            this.thirdLabel = new Label();
            this.FieldPanel = new TextFieldGroup();
            this.SuspendLayout();

            this.firstLabel.AutoSize = true;
            this.firstLabel.FlatStyle = FlatStyle.System;
            this.firstLabel.Location = new System.Drawing.Point(4, 4);
            this.firstLabel.Name = StringTable.BUS();
            this.firstLabel.Size = new System.Drawing.Size(59, 16);
            this.firstLabel.TabIndex = 29;
            this.firstLabel.Text = StringTable.BYm();
            this.firstLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

            this.secondLabel.AutoSize = true;
            this.secondLabel.FlatStyle = FlatStyle.System;
            this.secondLabel.Location = new System.Drawing.Point(4, 28);
            this.secondLabel.Name = StringTable.dPA();
            this.secondLabel.Size = new System.Drawing.Size(89, 16);
            this.secondLabel.TabIndex = 30;
            this.secondLabel.Text = StringTable.dPa();
            this.secondLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

            this.thirdLabel.AutoSize = true;
            this.thirdLabel.FlatStyle = FlatStyle.System;
            this.thirdLabel.Location = new System.Drawing.Point(4, 52);
            this.thirdLabel.Name = StringTable.dPB();
            this.thirdLabel.Size = new System.Drawing.Size(35, 16);
            this.thirdLabel.TabIndex = 32;
            this.thirdLabel.Text = StringTable.dPb();
            this.thirdLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

            this.FieldPanel.Anchor =
                ((AnchorStyles)
                    (((AnchorStyles.Top | AnchorStyles.Left)
                      | AnchorStyles.Right)));
            this.FieldPanel.AutoScroll = true;
            this.FieldPanel.AutoScrollMinSize = new System.Drawing.Size(36, 68);
            this.FieldPanel.SetVisible(true);
            this.FieldPanel.Location = new System.Drawing.Point(100, 0);
            this.FieldPanel.Name = StringTable.dPC();
            this.FieldPanel.Size = new System.Drawing.Size(36, 72);
            this.FieldPanel.TabIndex = 33;

            this.AutoScroll = true;

            this.Controls.Add(this.FieldPanel);
            this.Controls.Add(this.thirdLabel);
            this.Controls.Add(this.firstLabel);
            this.Controls.Add(this.secondLabel);
            this.Name = StringTable.dPc();
            this.Size = new System.Drawing.Size(136, 72);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
