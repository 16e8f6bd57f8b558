/*
 * Places a TypeSelectorGroup above a SplitRecordView and keeps the view's record type in step with
 * the selection. Bind shows the record's type and locks the selector before loading the record
 * into the view. Push and Route both save through the view, and Route picks which of two records
 * to save from the selected type.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using App.Adapters2;
using App.Controls;
using App.Forms3;
using App.Resources;

namespace App.Lists
{
	/// <summary>
	/// Record view with a record type selector above it
	/// </summary>
	public class CompositePanel : System.Windows.Forms.UserControl
	{
		private SplitRecordView AuthorPanel;
		private TypeSelectorGroup typeSelector;
		private System.ComponentModel.Container components;

		public CompositePanel()
		{

			this.InitializeComponent();
			// Must follow InitializeComponent, which creates typeSelector. The handler is combined
			// with any existing delegate rather than replacing it.
			typeSelector.SetSelectionChanged(typeSelector.GetSelectionChanged() + new EventHandler(this.OnTypeChanged));
		}

		private void OnTypeChanged(object sender, EventArgs e)
		{
			AuthorPanel.SetRecordType(typeSelector.GetSelectedType());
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


		/// <summary>
		/// Gets the record type chosen in the selector
		/// </summary>
		public Type GetSelectedType()
        {
            return typeSelector.GetSelectedType();
        }

		/// <summary>
		/// Outputs data from the record to the controls
		/// </summary>
		/// <param name="table"></param>
		public void Bind(IReportable2 table)
		{
            typeSelector.Bind(table);
            AuthorPanel.LoadRecord(table);

		}

		public void Push(IReportable2 table)
		{
            AuthorPanel.SaveRecord(table);
		}

		public void Route(FieldDescriptor field, DetailDescriptor detail)
		{
			// While summaryRadio is selected this saves detail; otherwise it saves field. Each
			// argument must implement IReportable2, or the cast throws.
			if (typeof(DetailDescriptor).IsAssignableFrom(typeSelector.GetSelectedType()))
			{
				AuthorPanel.SaveRecord((IReportable2)detail);
				return;
			}
			AuthorPanel.SaveRecord((IReportable2)field);
		}

		/// <summary>
		/// Sets accessability:true - only read, false - write value
		/// </summary>
        public void SetReadOnly(bool value)
        {
            AuthorPanel.SetReadOnly(value);
            // true locks the selector to the checked button, and false enables both.
            typeSelector.SetValue(value);
        }



		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.AuthorPanel = new SplitRecordView();
            this.typeSelector = new TypeSelectorGroup();
            this.SuspendLayout();

            this.AuthorPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top 
                  | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.AuthorPanel.Location = new System.Drawing.Point(0, 52);
            this.AuthorPanel.Name = StringTable.RecordViewName();
            this.AuthorPanel.Size = new System.Drawing.Size(288, 76);
            this.AuthorPanel.TabIndex = 0;

            this.typeSelector.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top 
                  | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.typeSelector.Location = new System.Drawing.Point(0, 4);
            this.typeSelector.Name = StringTable.TypeGroupName();
            this.typeSelector.Size = new System.Drawing.Size(288, 48);
            this.typeSelector.TabIndex = 1;
            // 
            // CompositePanel
            // 
            this.Controls.Add(this.typeSelector);
            this.Controls.Add(this.AuthorPanel);
            this.Name = StringTable.CompositePanelName();
            this.Size = new System.Drawing.Size(288, 128);
            this.ResumeLayout(false);
		}

		#endregion
	}
}
