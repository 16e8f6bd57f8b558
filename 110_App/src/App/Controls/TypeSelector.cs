/*
 * Two radio buttons that select between DetailDescriptor and FieldDescriptor and report changes
 * through a single replaceable delegate. detailRadio stands for FieldDescriptor and summaryRadio
 * for DetailDescriptor, and both CheckedChanged events funnel into OnSelectionChanged. Bind shows
 * a record's type and then locks the choice through SetValue(true).
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using App.Adapters2;
using App.Forms3;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    /// <summary>
    /// Two radio buttons choosing the record type.
    /// </summary>
    public class TypeSelector : System.Windows.Forms.UserControl, IValueHolder
    {
        private System.ComponentModel.Container components;
        protected System.Windows.Forms.RadioButton detailRadio;
        protected System.Windows.Forms.RadioButton summaryRadio;
        /// <summary>
        /// A single delegate rather than an event. Callers add to it by combining
        /// GetSelectionChanged with their handler and passing the sum back.
        /// </summary>
        private System.EventHandler selectionChanged;

        /// <summary>
        /// The designer checks summaryRadio, so a new selector reports DetailDescriptor.
        /// </summary>
        public TypeSelector()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Anything other than a checked detailRadio yields DetailDescriptor, including the state
        /// where neither button is checked.
        /// </summary>
        public Type GetSelectedType()
        {
            if (!detailRadio.Checked)
            {
                return typeof(DetailDescriptor);
            }
            return typeof(FieldDescriptor);
        }

        /// <summary>
        /// A type assignable to FieldDescriptor checks detailRadio, and every other type, null
        /// included, checks summaryRadio. Setting both Checked properties raises CheckedChanged on
        /// each button that changes, so the delegate can run twice for one switch.
        /// </summary>
        public void SetSelectedType(Type value)
        {
            Type type = value;
            if (typeof(FieldDescriptor).IsAssignableFrom(type))
            {
                detailRadio.Checked = true;
                summaryRadio.Checked = false;
                return;
            }
            detailRadio.Checked = false;
            summaryRadio.Checked = true;
        }

        public System.EventHandler GetSelectionChanged()
        {
            return selectionChanged;
        }

        public void SetSelectionChanged(System.EventHandler value)
        {
            selectionChanged = value;
        }

        /// <summary>
        /// Does nothing while no delegate is set, as is the case after the designer passes null.
        /// </summary>
        private void OnSelectionChanged(object sender, EventArgs e)
        {
            if (this.GetSelectionChanged() != null)
            {
                this.GetSelectionChanged().Invoke(sender, e);
            }
        }

        public void Bind(IReportable2 record)
        {
            this.SetSelectedType(record.GetRecordType());
            this.SetValue(true);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.detailRadio = new System.Windows.Forms.RadioButton();
            this.summaryRadio = new System.Windows.Forms.RadioButton();
            this.SuspendLayout();
            // 
            // detailRadio
            // 
            this.detailRadio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.detailRadio.AutoSize = true;
            this.detailRadio.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.detailRadio.Location = new System.Drawing.Point(148, 4);
            this.detailRadio.Name = StringTable.DetailRadioName();
            this.detailRadio.Size = new System.Drawing.Size(160, 22);
            this.detailRadio.TabIndex = 3;
            this.detailRadio.TabStop = true;
            this.detailRadio.Text = StringTable.DetailRadioText();
            this.detailRadio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.detailRadio.CheckedChanged += new System.EventHandler(this.OnDetailCheckedChanged);
            // 
            // summaryRadio
            // 
            this.summaryRadio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left)));
            this.summaryRadio.AutoSize = true;
            this.summaryRadio.Checked = true;
            this.summaryRadio.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.summaryRadio.Location = new System.Drawing.Point(4, 4);
            this.summaryRadio.Name = StringTable.SummaryRadioName();
            this.summaryRadio.Size = new System.Drawing.Size(150, 22);
            this.summaryRadio.TabIndex = 2;
            this.summaryRadio.TabStop = true;
            this.summaryRadio.Text = StringTable.SummaryRadioText();
            this.summaryRadio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.summaryRadio.CheckedChanged += new System.EventHandler(this.OnSummaryCheckedChanged);
            // 
            // TypeSelector
            // 
            this.Controls.Add(this.detailRadio);
            this.Controls.Add(this.summaryRadio);
            this.Name = StringTable.TypeSelectorControlName();
            this.Size = new System.Drawing.Size(308, 24);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void OnSummaryCheckedChanged(object sender, EventArgs e)
        {
            this.OnSelectionChanged(sender, e);
        }

        private void OnDetailCheckedChanged(object sender, EventArgs e)
        {
            this.OnSelectionChanged(sender, e);
        }

        /// <summary>
        /// true - only the checked button stays enabled, false - both buttons are enabled
        /// </summary>
        public void SetValue(bool value)
        {
            if (!value)
            {
                detailRadio.Enabled = true;
                summaryRadio.Enabled = true;
                return;
            }
            detailRadio.Enabled = detailRadio.Checked;
            summaryRadio.Enabled = summaryRadio.Checked;
        }
    }
}
