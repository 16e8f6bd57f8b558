/*
 * Lets the user choose, for one conflicting imported object, whether to merge it into the stored
 * object, add it as new or skip it, and shows the field comparison for that choice. SetData wraps
 * the values in a filtered view and hands them, with the current settings and decision, to the
 * embedded FieldTable, which then rebuilds its grid. Each radio-button change runs SetData again
 * so the table follows the new decision. In Ignore mode a message panel takes the table's place.
 * EditParameters edits the view settings through a dialog.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid;

namespace GALRIRIX.Merger
{
	public class ConflictUC : System.Windows.Forms.UserControl
	{		
		#region protected fields

		protected System.ComponentModel.IContainer components;
		protected System.Windows.Forms.RadioButton rbMerge;
		protected System.Windows.Forms.RadioButton rbAddNew;
		protected System.Windows.Forms.RadioButton rbIgnore;
		protected System.Windows.Forms.GroupBox gboxDecision;
		protected FieldTable ucFieldTable;
		private System.Windows.Forms.Label lProperties;
		protected DoNotImportMessageUC ucNotImportMessage;
		protected IObjectValues m_Fields;

		#endregion

		#region public fields

		public ViewFieldsSettings m_Settings = new ViewFieldsSettings();

		#endregion

		
		#region constructors

		public ConflictUC()
		{
			InitializeComponent();
			// The message panel copies the table's location, size and anchor so the two share one
			// spot; UpdateTable_Handler toggles which of them is visible.
			ucNotImportMessage = new DoNotImportMessageUC();
			this.Controls.Add(ucNotImportMessage);
			ucNotImportMessage.Location = ucFieldTable.Location;
			ucNotImportMessage.Size = ucFieldTable.Size;
			ucNotImportMessage.Anchor = ucFieldTable.Anchor;
		}

		#endregion
	
		#region public methods

		public void SetData(IObjectValues mt)
		{
			m_Fields = mt;
			ucFieldTable.SetData( new ObjectValuesWithFilteredFields(m_Fields), m_Settings, Decision );
			ucFieldTable.UpdateGrid();
		}

		public virtual void DefaultMerge()
		{
			ucFieldTable.m_Fields.DefaultMerge();
			ucFieldTable.UpdateGrid();
		}

		#endregion
		
		#region implementation of protected methods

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

		protected void InitializeComponent()
		{
			this.ucFieldTable = new FieldTable();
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
			// ConflictUC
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

		#region public properties

		public virtual ConflictDecision Decision
		{
			get 
			{
				// Add is checked first, then Merge; with neither checked the result is Ignore.
				if( rbAddNew.Checked )
				{
					return ConflictDecision.Add;
				}
				else if( rbMerge.Checked )
				{
					return ConflictDecision.Merge;
				}
				else
				{
					return ConflictDecision.Ignore;
				}
			}
			set 
			{
				switch( value )
				{
					case ConflictDecision.Add:
						rbAddNew.Checked = true;
						break;
					case ConflictDecision.Merge:
						rbMerge.Checked = true;
						break;
					case ConflictDecision.Ignore:
						rbIgnore.Checked = true;
						break;
				}
			}
		}

		#endregion
		
		#region Event handlers

		protected virtual void UpdateTable_Handler(object sender, System.EventArgs e)
		{
			// Switching buttons fires CheckedChanged on both the button losing its check and the
			// one gaining it, so the table is rebuilt twice per switch.
			if( m_Fields != null )
				SetData( m_Fields );
			else
				ucFieldTable.UpdateGrid();
			ucFieldTable.Visible = ( Decision != ConflictDecision.Ignore );
			ucNotImportMessage.Visible = ( Decision == ConflictDecision.Ignore );
			lProperties.Visible = (Decision != ConflictDecision.Ignore);
		}

		public virtual void EditParameters()
		{
			ViewFieldsSettingsForm d = new ViewFieldsSettingsForm();
			ViewFieldsSettings.Load(d,m_Settings);
			if (d.ShowDialog(this)==DialogResult.OK) 
			{
				ViewFieldsSettings.Load( m_Settings, d );
				ucFieldTable.UpdateGrid();
			}			
		}


		#endregion
	}
}
