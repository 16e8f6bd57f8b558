/*
 * Hosts a modal editor for database filters: a list pane on the left and, on the right, a
 * description pane that shares its spot with a hidden conditions pane. The constructor stores the
 * arguments and calls DataLoad, which links the panes to each other and to this dialog's events,
 * then raises LoadDialogEvent so the list pane fills itself. While an edit is open, Apply and
 * Cancel are hidden. Apply keeps a copy of the selected filter and closes with OK, and every close
 * saves the user filters.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using OBVEVO.Common;
using GARTARO.Filters.Core;

namespace GARTARO.Filters.GUI
{
	public class EditFiltersDialog : System.Windows.Forms.Form
	{
		private FilterListControl theFilterListControl;
		private FilterDescriptionControl theFilterDescriptionControl;
		private System.ComponentModel.Container components = null;
		private FilterConditionsControl theFilterConditionsControl;
		private System.Windows.Forms.Button ButtonApply;
		private System.Windows.Forms.Button ButtonCancel;
		
		public delegate void EditFiltersDialogLoadEventHandler(object sender, EditFiltersDialogLoadEventArgs ea);

		public event EditFiltersDialogLoadEventHandler LoadDialogEvent;

		public event EventHandler FinalizeViewEvent;

		/// <summary>
		/// Returns a new copy built from FilterResult, which only Apply sets, so read it after the
		/// dialog has returned OK.
		/// </summary>
		public NamedCustomDBFilter CurrentFilter
		{
			get
			{
				return new NamedCustomDBFilter(FilterResult);
			}
		}

		public void DataLoad()
		{
			this.Text = "Редактор пользовательских фильтров";
			theFilterDescriptionControl.theFilterListControl = theFilterListControl;
			theFilterDescriptionControl.Enabled = true;
			theFilterListControl.theFilterConditionsControl = theFilterConditionsControl;
			// Must run before LoadDialogEvent is raised below, because this setter is what
			// subscribes the list pane's DataLoad to that event.
			theFilterListControl.theEditFilterDialog = this;
			theFilterListControl.FilterListEditEvent += new FilterListControl.FilterListEditEventHandler(FilterListEdit);
			theFilterConditionsControl.Visible = false;
			theFilterConditionsControl.theFilterListControl = theFilterListControl;
			theFilterConditionsControl.Home = houseTuple.Home;
			theFilterConditionsControl.CloseEvent += new FilterConditionsControl.CloseEventHandler(FilterConditionsControlEdit);
			// List width plus conditions width, 190 + 500 = 690 by 400, which replaces the
			// designer's client size.
			Size size = new Size(theFilterListControl.Size.Width + theFilterConditionsControl.Size.Width, theFilterListControl.Size.Height);
			ClientSize = size;
			MaximizeBox = false;
			MinimizeBox = false;
			LoadDialogEvent(this, new EditFiltersDialogLoadEventArgs(this.Filters, UserFilterState));
		}
		
		public EditFiltersDialog(EditFiltersDialogArguments args)
		{
			InitializeComponent();
			houseTuple = args;
			DataLoad();
		}

		private System.Collections.ICollection Filters
		{
			get
			{
				return houseTuple.Filters;
			}
		}

		private int StandartFilterCount
		{
			get
			{
				return houseTuple.StandartFilterCount;
			}
		}

		private IUserFilterState UserFilterState
		{
			get
			{
				return houseTuple.UserFilterState;
			}
		}

		
		private UserFilter UserFilter
		{
			get
			{
				return UserFilterState.UserFilterInstance;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components != null) 
					components.Dispose();
			}
			base.Dispose(disposing);
		}
	
		private void InitializeComponent()
		{
			this.theFilterListControl = new FilterListControl();
			this.theFilterDescriptionControl = new FilterDescriptionControl();
			this.theFilterConditionsControl = new FilterConditionsControl();
			this.ButtonApply = new System.Windows.Forms.Button();
			this.ButtonCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// theFilterListControl
			// 
			this.theFilterListControl.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
			this.theFilterListControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.theFilterListControl.Location = new System.Drawing.Point(0, 0);
			this.theFilterListControl.Name = "m_FilterListControl";
			this.theFilterListControl.Size = new System.Drawing.Size(190, 400);
			this.theFilterListControl.TabIndex = 0;
			// 
			// theFilterDescriptionControl
			// 
			this.theFilterDescriptionControl.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.theFilterDescriptionControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.theFilterDescriptionControl.Location = new System.Drawing.Point(190, 0);
			this.theFilterDescriptionControl.Name = "m_FilterDescriptionControl";
			this.theFilterDescriptionControl.Size = new System.Drawing.Size(298, 400);
			this.theFilterDescriptionControl.TabIndex = 3;
			// 
			// theFilterConditionsControl
			// 
			this.theFilterConditionsControl.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.theFilterConditionsControl.Location = new System.Drawing.Point(190, 0);
			this.theFilterConditionsControl.Name = "m_FilterConditionsControl";
			this.theFilterConditionsControl.Size = new System.Drawing.Size(500, 400);
			this.theFilterConditionsControl.TabIndex = 6;
			// 
			// ButtonApply
			// 
			this.ButtonApply.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonApply.Location = new System.Drawing.Point(495, 330);
			this.ButtonApply.Name = "buttonApply";
			this.ButtonApply.Size = new System.Drawing.Size(184, 24);
			this.ButtonApply.TabIndex = 7;
			this.ButtonApply.Text = "Применить";
			this.ButtonApply.Click += new System.EventHandler(this.ButtonApply_Click);
			// 
			// ButtonCancel
			// 
			this.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ButtonCancel.Location = new System.Drawing.Point(495, 362);
			this.ButtonCancel.Name = "buttonCancel";
			this.ButtonCancel.Size = new System.Drawing.Size(184, 24);
			this.ButtonCancel.TabIndex = 8;
			this.ButtonCancel.Text = "Отменить";
			// 
			// EditFiltersDialog
			// 
			this.AcceptButton = this.ButtonApply;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.ButtonCancel;
			this.ClientSize = new System.Drawing.Size(687, 399);
			this.Controls.Add(this.ButtonCancel);
			this.Controls.Add(this.ButtonApply);
			this.Controls.Add(this.theFilterListControl);
			this.Controls.Add(this.theFilterDescriptionControl);
			this.Controls.Add(this.theFilterConditionsControl);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EditFiltersDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Closed += new System.EventHandler(this.EditFiltersDialog_Closed);
			this.ResumeLayout(false);

		}
		
		/// <summary>
		/// On every close, OK or Cancel, listeners get FinalizeViewEvent first and then the user
		/// filters are serialized.
		/// </summary>
		private void EditFiltersDialog_Closed(object sender, EventArgs e)
		{
			FinalizeViewEvent(this, new EventArgs());
			UserFilter.Serialize();
		}

		#region Edit/New filter methods
		private void FilterListEdit(object sender, FilterListEditEventArgs ea)
		{
			// Editing happens in the conditions pane, so the dialog's own buttons stay hidden
			// until that pane's CloseEvent brings them back.
			ButtonApply.Visible = false;
			ButtonCancel.Visible = false;
		}

		private void FilterConditionsControlEdit(object sender, CloseFilterConditionEventArgs ea)
		{
			ButtonApply.Visible = true;
			ButtonCancel.Visible = true;			
		}
		#endregion
		
		#region Apply filter event

		NamedCustomDBFilter FilterResult;
		EditFiltersDialogArguments houseTuple;

		private void ButtonApply_Click(object sender, System.EventArgs e)
		{
			FilterResult = new NamedCustomDBFilter(theFilterListControl.CurrentFilter);
			// Setting DialogResult on a modal form closes it, which then runs
			// EditFiltersDialog_Closed.
			DialogResult = DialogResult.OK;
		}
		#endregion		
	}
	public class EditFiltersDialogLoadEventArgs : EventArgs
	{
		public IUserFilterState UserFilterState;
		public ICollection Filters;
		public EditFiltersDialogLoadEventArgs(ICollection filters, IUserFilterState state)
		{
			Filters = filters;
			UserFilterState = state;
		}
	}
	/// <summary>
	/// Bundle handed to the constructor: the built-in filters, their count, the user filter state,
	/// and Home, which DataLoad passes on to the conditions pane.
	/// </summary>
	public class EditFiltersDialogArguments
	{
		public ICollection Filters;
		public int StandartFilterCount;
		public IUserFilterState UserFilterState;
		public object Home;
		public EditFiltersDialogArguments(ICollection filters, int count, IUserFilterState state, object home)
		{
			Filters = filters;
			StandartFilterCount = count;
			UserFilterState = state;
			Home = home;
		}
	}
}
