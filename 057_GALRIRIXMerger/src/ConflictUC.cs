/*
 * Shows one import conflict as a field table above three radio buttons that choose merge, add or
 * ignore. SetData stores the object values and passes a filtered wrapper, the shared view settings
 * and the current decision to the table, then redraws it. Each radio change calls SetData again,
 * so the table is rebuilt for the new decision. Ignore hides the table and its label and shows a
 * message control placed over the same area.
 */
using System.ComponentModel;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	public class ConflictUC : System.Windows.Forms.UserControl
	{
		
		protected System.Windows.Forms.RadioButton rbMerge;
		protected System.Windows.Forms.RadioButton rbAddNew;
		protected System.Windows.Forms.RadioButton rbIgnore;
		protected System.Windows.Forms.GroupBox gboxDecision;
		protected FieldTable ucFieldTable;
		private System.Windows.Forms.Label lProperties;

        protected DoNotImportMessageUC ucNotImportMessage;

		protected IObjectValues m_Fields;

		protected System.ComponentModel.IContainer components = null;
		public ViewFieldsSettings m_Settings=new ViewFieldsSettings();

		public ConflictUC()
		{
			InitializeComponent();
            // Created after InitializeComponent so it can copy the table's location, size and
            // anchor and cover exactly the same area.
            ucNotImportMessage = new DoNotImportMessageUC();
            this.Controls.Add(ucNotImportMessage);
            ucNotImportMessage.Location = ucFieldTable.Location;
            ucNotImportMessage.Size = ucFieldTable.Size;
            ucNotImportMessage.Anchor = ucFieldTable.Anchor;
		}

        public void SetData(IObjectValues mt)
        {
            m_Fields = mt;
            // A new filtered wrapper is built on every call, and the decision is read from the
            // radio buttons at that moment.
            ucFieldTable.SetData(new ObjectValuesWithFilteredFields(m_Fields), m_Settings, Decision);
            ucFieldTable.UpdateGrid();
        }
        public virtual void DefaultMerge()
        {
            // Uses the wrapper held by the table, so SetData must have run before this.
            ucFieldTable.m_Fields.DefaultMerge();
            ucFieldTable.UpdateGrid();
        }

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		protected void InitializeComponent()
		{
            this.ucFieldTable = new GALRIRIX.Merger.FieldTable();
            this.gboxDecision = new System.Windows.Forms.GroupBox();
            this.rbMerge = new System.Windows.Forms.RadioButton();
            this.rbAddNew = new System.Windows.Forms.RadioButton();
            this.rbIgnore = new System.Windows.Forms.RadioButton();
            this.lProperties = new System.Windows.Forms.Label();
            this.gboxDecision.SuspendLayout();
            this.SuspendLayout();
            // 
            // ucFieldTable
            // 
            this.ucFieldTable.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.ucFieldTable.AutoScroll = true;
            this.ucFieldTable.AutoScrollMinSize = new System.Drawing.Size(272, 160);
            this.ucFieldTable.Location = new System.Drawing.Point(8, 32);
            this.ucFieldTable.Name = "ucFieldTable";
            this.ucFieldTable.Size = new System.Drawing.Size(376, 160);
            this.ucFieldTable.TabIndex = 0;
            // 
            // gboxDecision
            // 
            this.gboxDecision.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.gboxDecision.Controls.Add(this.rbMerge);
            this.gboxDecision.Controls.Add(this.rbAddNew);
            this.gboxDecision.Controls.Add(this.rbIgnore);
            this.gboxDecision.Location = new System.Drawing.Point(8, 192);
            this.gboxDecision.Name = "gboxDecision";
            this.gboxDecision.Size = new System.Drawing.Size(376, 88);
            this.gboxDecision.TabIndex = 17;
            this.gboxDecision.TabStop = false;
            this.gboxDecision.Text = "Действие";
            // 
            // rbMerge
            // 
            this.rbMerge.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbMerge.Checked = true;
            this.rbMerge.Location = new System.Drawing.Point(24, 16);
            this.rbMerge.Name = "rbMerge";
            this.rbMerge.Size = new System.Drawing.Size(344, 24);
            this.rbMerge.TabIndex = 11;
            this.rbMerge.TabStop = true;
            this.rbMerge.Text = "Объединить — изменить объект из базы, не добавляя новый";
            this.rbMerge.CheckedChanged += new System.EventHandler(this.UpdateTable_Handler);
            // 
            // rbAddNew
            // 
            this.rbAddNew.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbAddNew.Location = new System.Drawing.Point(24, 37);
            this.rbAddNew.Name = "rbAddNew";
            this.rbAddNew.Size = new System.Drawing.Size(344, 24);
            this.rbAddNew.TabIndex = 12;
            this.rbAddNew.Text = "Добавить новый — добавить импортируемый объект в базу";
            this.rbAddNew.CheckedChanged += new System.EventHandler(this.UpdateTable_Handler);
            // 
            // rbIgnore
            // 
            this.rbIgnore.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbIgnore.Location = new System.Drawing.Point(24, 58);
            this.rbIgnore.Name = "rbIgnore";
            this.rbIgnore.Size = new System.Drawing.Size(344, 24);
            this.rbIgnore.TabIndex = 13;
            this.rbIgnore.Text = "Проигнорировать — не импортировать объект";
            this.rbIgnore.CheckedChanged += new System.EventHandler(this.UpdateTable_Handler);
            // 
            // lProperties
            // 
            this.lProperties.Location = new System.Drawing.Point(8, 8);
            this.lProperties.Name = "lProperties";
            this.lProperties.Size = new System.Drawing.Size(376, 23);
            this.lProperties.TabIndex = 18;
            this.lProperties.Text = "Свойства конфликтующих объектов:";
            // 
            // ConflictFields
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(392, 288);
            this.Controls.Add(this.lProperties);
            this.Controls.Add(this.ucFieldTable);
            this.Controls.Add(this.gboxDecision);
            this.Name = "ConflictFields";
            this.Size = new System.Drawing.Size(392, 288);
            this.gboxDecision.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		public virtual ConflictDecision Decision
		{
			get
			{
				// Add is tested first, then merge; with neither checked the result is ignore.
				return rbAddNew.Checked ? ConflictDecision.Add : rbMerge.Checked? ConflictDecision.Merge: ConflictDecision.Ignore;
			}
			set
			{
				// Setting Checked raises CheckedChanged, which rebuilds the table. A value outside
				// the three cases leaves the buttons unchanged.
				switch(value)
				{
					case ConflictDecision.Add: rbAddNew.Checked=true;break;
					case ConflictDecision.Merge: rbMerge.Checked=true;break;
					case ConflictDecision.Ignore: rbIgnore.Checked=true;break;
				}
			}
		}

		/// <summary>
		/// Runs on every CheckedChanged, so one switch of decision runs it twice: once for the
		/// button that was unchecked and once for the one that was checked.
		/// </summary>
		protected virtual void UpdateTable_Handler(object sender, System.EventArgs e)
		{
            if (m_Fields != null)
                SetData(m_Fields);
            else
                ucFieldTable.UpdateGrid();
			ucFieldTable.Visible= Decision!=ConflictDecision.Ignore;
			ucNotImportMessage.Visible=Decision==ConflictDecision.Ignore; 
            lProperties.Visible= Decision!=ConflictDecision.Ignore;
		}
		public virtual void EditParameters()
		{
			ViewFieldsSettingsForm frm=new ViewFieldsSettingsForm();
            // The form is filled from the settings first. They are copied back only on OK, so
            // Cancel leaves the settings unchanged.
            ViewFieldsSettings.Load(frm, m_Settings);
            if (frm.ShowDialog(this) == DialogResult.OK)
            {
                ViewFieldsSettings.Load(m_Settings, frm);
                ucFieldTable.UpdateGrid();
            }
		}
	}
}
