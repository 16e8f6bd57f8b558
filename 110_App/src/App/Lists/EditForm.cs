/*
 * Edits one record through a ValueFieldBinder over three labelled text boxes, with a TypeSelector
 * choosing the record type. Changing the selection only reroutes captions and controls through
 * RouteByType; it does not reload or save data. Bind locks the selector and then dispatches, loads
 * and routes the record.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using App.Adapters2;
using App.Controls;
using App.Forms3;
using App.Resources;

namespace App.Lists
{
	/// <summary>
	/// Editor with a record type selector and three captioned text boxes.
	/// </summary>
    public class EditForm : System.Windows.Forms.UserControl
	{     
		private IContainer components;
		private TypeSelector typeSelector;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox resultBox;
		private System.Windows.Forms.TextBox yearBox;
		private System.Windows.Forms.TextBox researchBox;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label yearLabel;
		private System.Windows.Forms.Label researchLabel;
        private ValueFieldBinder binder = new ValueFieldBinder();


        public EditForm()
		{
			this.InitializeComponent();
            // Must follow InitializeComponent, and the captions come from the StringTable
            // defaults. Because of the crosswise TextBoxBinder parameters, Email goes to yearBox,
            // Phone to resultBox and Fax to researchBox.
            binder.Setup(researchLabel, researchBox, yearLabel, yearBox, label4, resultBox);
            // Adds to any existing delegate instead of replacing it.
            typeSelector.SetSelectionChanged(typeSelector.GetSelectionChanged() + new EventHandler(this.OnTypeChanged));
		}

        /// <summary>
        /// Call only after construction, because this casts and uses the binder that Setup built
        /// and applies the item limits at once.
        /// </summary>
        public void ApplyValidation(LimitApplier limits)
        {
            binder.ApplyValidation(limits);
        }

        private void OnTypeChanged(object sender, EventArgs e)
        {
            binder.RouteByType(typeSelector.GetSelectedType());
        }

        public Type GetSelectedType()
        {
            return typeSelector.GetSelectedType();
        }

		public void Bind(IReportable2 record)
        {
            typeSelector.Bind(record);
            binder.Bind(record);
        }

		public void Push(IReportable2 record)
		{ 
			binder.Push(record);
		}

        public void SetReadOnly(bool value)
        {
            typeSelector.SetValue(value);
            binder.SetReadOnly(value);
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


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.label1 = new System.Windows.Forms.Label();
            this.resultBox = new System.Windows.Forms.TextBox();
            this.yearBox = new System.Windows.Forms.TextBox();
            this.researchBox = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.yearLabel = new System.Windows.Forms.Label();
            this.researchLabel = new System.Windows.Forms.Label();
            this.typeSelector = new TypeSelector();
            this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.FlatStyle = FlatStyle.System;
			this.label1.Font = new Font(StringTable.CaptionFontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((Byte)(204)));
			this.label1.Location = new Point(11, 9);
			this.label1.Name = StringTable.CaptionLabelName();
			this.label1.Size = new Size(97, 13);
			this.label1.TabIndex = 50;
			this.label1.Text = StringTable.Caption();
			// 
			// resultBox
			// 
			this.resultBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.resultBox.Location = new Point(123, 85);
			this.resultBox.Name = StringTable.ResultBoxName();
			this.resultBox.Size = new Size(260, 20);
			this.resultBox.TabIndex = 66;
			// 
			// yearBox
			// 
			this.yearBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.yearBox.Location = new Point(123, 61);
			this.yearBox.Name = StringTable.YearBoxName();
			this.yearBox.Size = new Size(260, 20);
			this.yearBox.TabIndex = 65;
			// 
			// researchBox
			// 
			this.researchBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.researchBox.Location = new Point(123, 38);
			this.researchBox.Name = StringTable.ResearchBoxName();
			this.researchBox.Size = new Size(260, 20);
			this.researchBox.TabIndex = 64;
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new Point(7, 85);
			this.label4.Name = StringTable.ResultLabelName();
			this.label4.Size = new Size(57, 13);
			this.label4.TabIndex = 63;
			this.label4.Text = StringTable.ShortResult();
			// 
			// yearLabel
			// 
			this.yearLabel.AutoSize = true;
			this.yearLabel.Location = new Point(7, 61);
			this.yearLabel.Name = StringTable.YearLabelName();
			this.yearLabel.Size = new Size(32, 13);
			this.yearLabel.TabIndex = 62;
			this.yearLabel.Text = StringTable.ShortYear();
			// 
			// researchLabel
			// 
			this.researchLabel.AutoSize = true;
			this.researchLabel.Location = new Point(7, 38);
			this.researchLabel.Name = StringTable.ResearchLabelName();
			this.researchLabel.Size = new Size(59, 13);
			this.researchLabel.TabIndex = 61;
			this.researchLabel.Text = StringTable.ShortResearch();
			// 
			// typeSelector
			// 
			this.typeSelector.SetSelectionChanged(null);
			this.typeSelector.SetSelectedType(typeof(DetailDescriptor));
			this.typeSelector.Location = new Point(120, 5);
			this.typeSelector.Name = StringTable.TypeSelectorName();
			this.typeSelector.Size = new Size(268, 24);
			this.typeSelector.TabIndex = 49;
			// 
			// EditForm
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.resultBox);
			this.Controls.Add(this.yearBox);
			this.Controls.Add(this.researchBox);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.yearLabel);
			this.Controls.Add(this.researchLabel);
			this.Controls.Add(this.typeSelector);
			this.Controls.Add(this.label1);
			this.MinimumSize = new Size(387, 106);
			this.Name = StringTable.EditFormName();
            this.Size = new System.Drawing.Size(387, 106);
            this.ResumeLayout(false);
            this.PerformLayout();
		}
		#endregion
	}
}
