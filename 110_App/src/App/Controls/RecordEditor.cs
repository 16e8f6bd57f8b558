/*
 * Edits one record through a view panel, a settings panel, a reference box and a multi-line name
 * box. OnUnbind and Bind copy a record into the controls, view panel first, and OnBind and Push
 * copy the controls back into a record in the same order. ReadLastSequence creates a new record
 * whose class depends on the view panel's selected type, then fills it from the controls. Resizing
 * shares the width change between the two side-by-side panels and the reference box, measured from
 * widths captured once in the constructor.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using App.Forms3;
using App.Adapters2;
using App.Import2;
using App.Lists;
using App.Resources;
using AddressSheets;

namespace App.Controls
{
    public class RecordEditor : InputControl, IItemBinder
    {
        #region fMemberVariables

        private CompositePanel viewPanel;
        private SettingsPanel settingsPanel;

        private Label referenceLabel;
        private TextBox referenceTextBox;
        private Label nameLabel;
        private TextBox nameTextBox;

        private Container components;
        /// <summary>
        /// Sizes and left edges recorded once. HandleResize computes every new width from these
        /// rather than from the current widths, so repeated resizes do not add up rounding errors.
        /// </summary>
        private int initialWidth, initialSettingsWidth, initialViewWidth, initialReferenceWidth, settingsLeft, referenceLeft, labelLeft;

        #endregion
        /// <summary>
        /// Ctor.
        /// </summary>
        public RecordEditor()
        {
            this.InitializeComponent();
            this.settingsPanel.CollapseLayout();

            // Captured after CollapseLayout, so the baseline is the layout that call leaves
            // behind.
            this.initialWidth = this.Width;
            this.initialSettingsWidth = this.settingsPanel.Width;
            this.initialViewWidth = this.viewPanel.Width;
            this.initialReferenceWidth = this.referenceTextBox.Width;

            this.settingsLeft = settingsPanel.Location.X;
            this.referenceLeft = referenceTextBox.Location.X;
            this.labelLeft = referenceLabel.Location.X;
        }

        #region - - - Cleanup - - -
        protected override void Dispose( bool disposing )
        {
            if( disposing && components != null )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }
        #endregion

        #region - - - Data Handling - - -

        #region - - - Read Data - - -
        private void ReadRecord(IReportable2 record)
        {
            referenceTextBox.Text = record.GetReference();
            nameTextBox.Text = record.Name3();
            settingsPanel.LoadValues((y) record);
        }
        #endregion

        #region - - - Write Data - - -

        private void WriteRecord(IReportable2 record)
        {
            record.SetReference(referenceTextBox.Text);
            ((INameHolder) record).Name4(nameTextBox.Text);
            settingsPanel.ShowValues((y) record);
        }

        #endregion
        #region - - - Overrides PropPair - - -

        public override void OnUnbind(ITypeProvider provider)
        {
            // Loads the provider into the controls through Bind; the provider must be an
            // IReportable2, or the cast throws.
            this.Bind((IReportable2) provider);
        }
        /// <summary>
        /// Load Data from Schema
        /// </summary>
        public void Bind(IReportable2 record)
        {
            viewPanel.Bind(record);
            this.ReadRecord(record);
        }

        #endregion

        #region - - - Overrides PropPair - - -
        public override void OnBind(ITypeProvider provider)
        {
            // Writes the controls back into the provider, which must be an IReportable2.
            this.Push((IReportable2) provider);
        }
        public void Push(IReportable2 record)
        {
            viewPanel.Push(record);
            this.WriteRecord(record);
        }
        #endregion

        #region - - - Properties - - -

        /// <summary>
        /// Get Type of involved Data
        /// </summary>
        public override Type GetExposureRecipients()
        {
            return this.viewPanel.GetSelectedType();
        }

        /// <summary>
        /// Create instance of
        /// involved Data
        /// </summary>
        public IReportable2 ReadLastSequence()
        {
            // A type assignable to IFieldItem gives a RecordBase. Any other selected type, or
            // none, gives an Order, since IsAssignableFrom returns false for null.
            if (typeof(IFieldItem).IsAssignableFrom(GetExposureRecipients()))
            {
                IFieldItem fieldItem = new RecordBase();
                this.Push(fieldItem);
                return fieldItem;
            }
            else
            {
                IListItem listItem = new Order();
                this.Push(listItem);
                return listItem;
            }

        }


        /// <summary> 
        /// read only Flag
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void SetReadOnly(bool b)
        {
            viewPanel.SetReadOnly(b);
            referenceTextBox.ReadOnly = b;
            nameTextBox.ReadOnly = b;
        }
        #endregion

        #endregion

        #region - - - Component-Designer Code - - -

        private void InitializeComponent()
        {
            this.viewPanel = new CompositePanel();
            this.referenceLabel = new Label();
            this.referenceTextBox = new TextBox();
            this.nameLabel = new Label();
            this.nameTextBox = new TextBox();
            this.settingsPanel = new SettingsPanel();
            this.SuspendLayout();

            this.viewPanel.Location = new System.Drawing.Point(4, 0);
            this.viewPanel.Name = StringTable.doW();
            this.viewPanel.Size = new System.Drawing.Size(288, 128);
            this.viewPanel.TabIndex = 0;

            this.referenceLabel.AutoSize = true;
            this.referenceLabel.Location = new System.Drawing.Point(6, 128);
            this.referenceLabel.Name = StringTable.dow();
            this.referenceLabel.Size = new System.Drawing.Size(111, 13);
            this.referenceLabel.TabIndex = 3;
            this.referenceLabel.Text = StringTable.doX();
            this.referenceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

            this.referenceTextBox.Location = new System.Drawing.Point(156, 128);
            this.referenceTextBox.Name = StringTable.sz();
            this.referenceTextBox.Size = new System.Drawing.Size(425, 20);
            this.referenceTextBox.TabIndex = 4;

            this.nameLabel.Location = new System.Drawing.Point(6, 155);
            this.nameLabel.Name = StringTable.dox();
            this.nameLabel.Size = new System.Drawing.Size(156, 20);
            this.nameLabel.TabIndex = 5;
            this.nameLabel.Text = StringTable.doY();

            this.nameTextBox.AcceptsReturn = true;
            this.nameTextBox.AcceptsTab = true;
            this.nameTextBox.Anchor =
                ((AnchorStyles) ((((AnchorStyles.Top | AnchorStyles.Bottom)
                                   | AnchorStyles.Left)
                                  | AnchorStyles.Right)));
            this.nameTextBox.Location = new System.Drawing.Point(8, 174);
            this.nameTextBox.Multiline = true;
            this.nameTextBox.Name = StringTable.doy();
            this.nameTextBox.ScrollBars = ScrollBars.Both;
            this.nameTextBox.Size = new System.Drawing.Size(573, 51);
            this.nameTextBox.TabIndex = 6;
            this.nameTextBox.WordWrap = false;

            this.settingsPanel.AutoScroll = true;
            this.settingsPanel.AutoScrollMinSize = new System.Drawing.Size(285, 216);
            this.settingsPanel.Location = new System.Drawing.Point(295, 14);
            this.settingsPanel.Name = StringTable.doZ();
            this.settingsPanel.Size = new System.Drawing.Size(294, 140);
            this.settingsPanel.TabIndex = 7;

            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(590, 210);
            this.Controls.Add(this.settingsPanel);
            this.Controls.Add(this.nameTextBox);
            this.Controls.Add(this.nameLabel);
            this.Controls.Add(this.referenceTextBox);
            this.Controls.Add(this.referenceLabel);
            this.Controls.Add(this.viewPanel);
            this.Name = StringTable.doz();
            this.Size = new System.Drawing.Size(592, 233);
            this.Resize += this.HandleResize;
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private void HandleResize(object sender, EventArgs e)
        {
            // Half of the width change goes to w, truncated toward zero. Growing from 592 to 693
            // gives w = 50: the view and settings panels each widen by 50, the settings panel
            // moves right by 50, and the reference box widens by 100. Shrinking makes w negative.
            int w = (this.Width - this.initialWidth) / 2;

            this.viewPanel.Width = this.initialViewWidth + w;

            // The settings panel's top is kept 14 pixels below the view panel's, matching the
            // designer offset.
            this.settingsPanel.Location = new System.Drawing.Point(this.settingsLeft + w, this.viewPanel.Location.Y + 14);
            this.settingsPanel.Width = this.initialSettingsWidth + w;

            this.referenceTextBox.Width = this.initialReferenceWidth + 2 * w;
        }
    }
}
