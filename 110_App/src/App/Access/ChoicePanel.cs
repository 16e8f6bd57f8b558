/*
 * Lets the user pick one of three merge outcomes (RobotDecides, ForceMerge or NoMerge) with radio
 * buttons. Depending on that choice, it shows either a property grid of the bound item or a
 * DetailView placed in the same rectangle. InitializeChoices builds the controls, and it must run
 * before the constructor copies the grid's location, size and anchor onto DetailPanel. BindItem
 * wraps the item in a FilteredSource and hands it to the grid, together with the shared
 * MergeService options and the current choice. Any radio change refreshes the grid and swaps which
 * of the grid and the detail panel is visible, while OpenMergeDialog edits MergeService through a
 * dialog.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace App.Access
{
	public class ChoicePanel : System.Windows.Forms.UserControl
	{
		protected System.ComponentModel.IContainer Components;
		protected System.Windows.Forms.RadioButton PrimaryRadio;
		protected System.Windows.Forms.RadioButton SecondaryRadio;
		protected System.Windows.Forms.RadioButton TertiaryRadio;
		protected System.Windows.Forms.GroupBox ChoiceGroup;

		protected PropertyGridPanel ItemGrid;
		/// <summary>
		/// Options passed to the grid in BindItem and edited in OpenMergeDialog; it starts as a
		/// fresh OptionSet.
		/// </summary>
		public global::App.Forms3.OptionSet MergeService = new global::App.Forms3.OptionSet();
		private System.Windows.Forms.Label gridCaption;
		protected DetailView DetailPanel;
		/// <summary>
		/// Last item passed to BindItem; it is null until BindItem is first called.
		/// </summary>
		protected IItemCollection CurrentItem;

		public ChoicePanel()
		{
			InitializeChoices();
			DetailPanel = new DetailView();
			this.Controls.Add(DetailPanel);
			// DetailPanel is laid exactly over the grid, so switching to or from NoMerge only
			// needs to change visibility, not layout.
			DetailPanel.Location = ItemGrid.Location;
			DetailPanel.Size = ItemGrid.Size;
			DetailPanel.Anchor = ItemGrid.Anchor;
		}

		public void BindItem(IItemCollection item)
		{
			CurrentItem = item;
			// The selected state is read once here; later radio changes do not rebind the grid,
			// because OnChoiceChanged only refreshes rows.
			ItemGrid.Bind(new global::App.Adapters2.FilteredSource(CurrentItem), this.MergeService, GetSelectedState());
			ItemGrid.RefreshRows();
		}

		public virtual void ResetView()
		{
			// Resets whatever source the grid currently holds, then redraws the rows from it.
			ItemGrid.Source.Reset();
			ItemGrid.RefreshRows();
		}

		#region Component Designer generated code
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (Components != null)
				{
					Components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		protected void InitializeChoices()
		{
			this.ItemGrid = new PropertyGridPanel();
			this.ChoiceGroup = new System.Windows.Forms.GroupBox();
			this.PrimaryRadio = new System.Windows.Forms.RadioButton();
			this.SecondaryRadio = new System.Windows.Forms.RadioButton();
			this.TertiaryRadio = new System.Windows.Forms.RadioButton();
			this.gridCaption = new System.Windows.Forms.Label();
			// Layout is suspended while the controls are configured and resumed once at the end,
			// so the layout is not recomputed after every property set.
			this.ChoiceGroup.SuspendLayout();
			this.SuspendLayout();
			// 
			// propertyGrid1
			// 
			this.ItemGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ItemGrid.AutoScroll = true;
			this.ItemGrid.AutoScrollMinSize = new System.Drawing.Size(272, 160);
			this.ItemGrid.Location = new System.Drawing.Point(8, 32);
			this.ItemGrid.Name = "propertyGrid1";
			this.ItemGrid.Size = new System.Drawing.Size(376, 160);
			this.ItemGrid.TabIndex = 0;
			// 
			// groupBoxResult
			// 
			this.ChoiceGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ChoiceGroup.Controls.Add(this.PrimaryRadio);
			this.ChoiceGroup.Controls.Add(this.SecondaryRadio);
			this.ChoiceGroup.Controls.Add(this.TertiaryRadio);
			this.ChoiceGroup.Location = new System.Drawing.Point(8, 192);
			this.ChoiceGroup.Name = "groupBoxResult";
			this.ChoiceGroup.Size = new System.Drawing.Size(376, 88);
			this.ChoiceGroup.TabIndex = 17;
			this.ChoiceGroup.TabStop = false;
			this.ChoiceGroup.Text = "Результат";
			// 
			// radioButtonRobotDecided
			// 
			this.PrimaryRadio.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			// RobotDecides is the default choice. Checked is set before the handler is attached,
			// so this initial selection does not raise OnChoiceChanged.
			this.PrimaryRadio.Checked = true;
			this.PrimaryRadio.Location = new System.Drawing.Point(24, 16);
			this.PrimaryRadio.Name = "radioButtonRobotDecided";
			this.PrimaryRadio.Size = new System.Drawing.Size(344, 24);
			this.PrimaryRadio.TabIndex = 11;
			this.PrimaryRadio.TabStop = true;
			this.PrimaryRadio.Text = "Решает робот";
			// All three radios share one handler. WinForms raises CheckedChanged both for the
			// radio being cleared and for the one being set, so it runs twice per switch, and the
			// last call sees the final state.
			this.PrimaryRadio.CheckedChanged += new System.EventHandler(this.OnChoiceChanged);
			// 
			// radioButtonMergeForce
			// 
			this.SecondaryRadio.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.SecondaryRadio.Location = new System.Drawing.Point(24, 37);
			this.SecondaryRadio.Name = "radioButtonMergeForce";
			this.SecondaryRadio.Size = new System.Drawing.Size(344, 24);
			this.SecondaryRadio.TabIndex = 12;
			this.SecondaryRadio.Text = "Объединить принудительно";
			this.SecondaryRadio.CheckedChanged += new System.EventHandler(this.OnChoiceChanged);
			// 
			// radioButtonMergeNoway
			// 
			this.TertiaryRadio.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.TertiaryRadio.Location = new System.Drawing.Point(24, 58);
			this.TertiaryRadio.Name = "radioButtonMergeNoway";
			this.TertiaryRadio.Size = new System.Drawing.Size(344, 24);
			this.TertiaryRadio.TabIndex = 13;
			this.TertiaryRadio.Text = "Не объединять";
			this.TertiaryRadio.CheckedChanged += new System.EventHandler(this.OnChoiceChanged);
			// 
			// propertyGridLabel
			// 
			this.gridCaption.Location = new System.Drawing.Point(8, 8);
			this.gridCaption.Name = "propertyGridLabel";
			this.gridCaption.Size = new System.Drawing.Size(376, 23);
			this.gridCaption.TabIndex = 18;
			this.gridCaption.Text = "Ответы экспертов:";
			// 
			// GridCasesExpertsDecisions
			// 
			this.AutoScroll = true;
			// Scroll bars appear once the control is shrunk below its designed 392 by 288 size.
			this.AutoScrollMinSize = new System.Drawing.Size(392, 288);
			this.Controls.Add(this.gridCaption);
			this.Controls.Add(this.ItemGrid);
			this.Controls.Add(this.ChoiceGroup);
			this.Name = "GridCasesExpertsDecisions";
			this.Size = new System.Drawing.Size(392, 288);
			this.ChoiceGroup.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		public virtual ItemKind GetSelectedState()
		{
			// SecondaryRadio is tested first, then PrimaryRadio. NoMerge is returned when
			// TertiaryRadio is checked and also when no radio is checked.
			if (SecondaryRadio.Checked)
			{
				return ItemKind.ForceMerge;
			}

			if (PrimaryRadio.Checked)
			{
				return ItemKind.RobotDecides;
			}

			return ItemKind.NoMerge;
		}

		public virtual void SetSelectedState(ItemKind state)
		{
			// Checking one radio clears the others in the group and raises OnChoiceChanged. Any
			// other ItemKind, such as Unresolved, leaves the radios unchanged.
			switch (state)
			{
				case ItemKind.ForceMerge:
					SecondaryRadio.Checked = true;
					break;
				case ItemKind.RobotDecides:
					PrimaryRadio.Checked = true;
					break;
				case ItemKind.NoMerge:
					TertiaryRadio.Checked = true;
					break;

			}
		}

		protected virtual void OnChoiceChanged(object sender, EventArgs e)
		{
			ItemGrid.RefreshRows();
			// For example, choosing NoMerge hides the grid and its caption and shows DetailPanel;
			// either of the other choices does the reverse.
			ItemGrid.Visible = (GetSelectedState() != ItemKind.NoMerge);
			DetailPanel.Visible = (GetSelectedState() == ItemKind.NoMerge);
			gridCaption.Visible = (GetSelectedState() != ItemKind.NoMerge);
		}

		public virtual void OpenMergeDialog()
		{
			global::App.Forms3.OptionsDialog dialog = new global::App.Forms3.OptionsDialog();
			// The dialog is the first argument before showing, and MergeService is the first
			// argument after OK, so cancelling skips the second copy and the row refresh.
			global::App.Forms3.OptionSet.CopyFrom(dialog, MergeService);
			if (dialog.ShowDialog(this) == DialogResult.OK)
			{
				global::App.Forms3.OptionSet.CopyFrom(MergeService, dialog);
				ItemGrid.RefreshRows();
			}
		}
	}
}
