/*
 * A small input control that pairs a text box with a link. Clicking the link opens a search window
 * chosen by the bound ColumnSpec's Mode. A confirmed choice becomes CurrentRow and is passed to
 * the row handlers. Typing raises the control's own TextChanged and then the handlers added with
 * AddChanged. The setters for the two child controls move the event subscriptions to the new
 * control, and the link does nothing until Bind supplies a ColumnSpec.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using App.Resources;
using App.Search;

namespace Dialogs2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class RowLinkBox : UserControl
	{
		private IContainer components;
		private LinkLabel mOpenLink;
		private TextBox mInputBox;
		private EventHandler mChangedHandlers;
		private ColumnSpec mColumnSpec;
		public DataRow CurrentRow;
		private RowHandler mRowHandlers;

		public delegate void RowHandler(RowLinkBox sender, DataRow row);

		public RowLinkBox()
		{
			this.InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		private void InitializeComponent()
		{
			this.SetInputBox(new TextBox());
			this.SetOpenLink(new LinkLabel());
			this.SuspendLayout();
			this.GetInputBox().Dock = DockStyle.Fill;
			this.GetInputBox().Location = new Point(0, 0);
			this.GetInputBox().Margin = new Padding(2);
			this.GetInputBox().MaxLength = 255;
			this.GetInputBox().Name = StringTable.BOn();
			this.GetInputBox().Size = new Size(98, 20);
			this.GetInputBox().TabIndex = 0;
			this.GetOpenLink().AutoSize = true;
			this.GetOpenLink().Dock = DockStyle.Right;
			this.GetOpenLink().Location = new Point(98, 0);
			this.GetOpenLink().Margin = new Padding(0);
			this.GetOpenLink().Name = StringTable.BOO();
			this.GetOpenLink().Padding = new Padding(3, 3, 0, 0);
			this.GetOpenLink().Size = new Size(60, 16);
			this.GetOpenLink().TabIndex = 1;
			this.GetOpenLink().TabStop = true;
			this.GetOpenLink().Text = StringTable.BOo();
			this.AutoScaleDimensions = new SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.BackColor = Color.Transparent;
			this.Controls.Add(this.GetInputBox());
			this.Controls.Add(this.GetOpenLink());
			this.Margin = new Padding(2);
			this.Name = StringTable.BOP();
			this.Size = new Size(158, 16);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		public virtual LinkLabel GetOpenLink()
		{
			return mOpenLink;
		}

		/// <summary>
		/// Unsubscribing from the old link before the swap keeps it from still calling this
		/// control's handlers.
		/// </summary>
		public virtual void SetOpenLink(LinkLabel openLink)
		{
			if (mOpenLink != null)
			{
				mOpenLink.Click -= this.OpenLink_Click;
				mOpenLink.LinkClicked -= this.OpenLink_LinkClicked;
				mOpenLink.Paint -= this.OpenLink_Paint;
			}
			mOpenLink = openLink;
			if (mOpenLink != null)
			{
				mOpenLink.LinkClicked += this.OpenLink_LinkClicked;
				mOpenLink.Paint += this.OpenLink_Paint;
			}
		}

		public virtual TextBox GetInputBox()
		{
			return mInputBox;
		}

		public virtual void SetInputBox(TextBox inputBox)
		{
			if (mInputBox != null)
			{
				mInputBox.TextChanged -= this.InputBox_TextChanged;
			}
			mInputBox = inputBox;
			if (mInputBox != null)
			{
				mInputBox.TextChanged += this.InputBox_TextChanged;
			}
		}

		public void AddChanged(EventHandler handler)
		{
			mChangedHandlers = (EventHandler)Delegate.Combine(mChangedHandlers, handler);
		}

		public void RemoveChanged(EventHandler handler)
		{
			mChangedHandlers = (EventHandler)Delegate.Remove(mChangedHandlers, handler);
		}

		public DataRow GetCurrentRow()
		{
			return CurrentRow;
		}

		public bool HasCurrentRow
		{
			get { return CurrentRow != null; }
		}

		/// <summary>
		/// Before Bind, this method and SetEditorFlag do nothing, since there is no ColumnSpec to
		/// change.
		/// </summary>
		public void SetDisplayMode(ListSource source)
		{
			if (mColumnSpec != null)
			{
				mColumnSpec.Source = source;
			}
		}

		public void SetEditorFlag(bool value)
		{
			if (mColumnSpec != null)
			{
				mColumnSpec.IsSearchable = value;
			}
		}

		public void Bind(ColumnSpec columnSpec, bool isReadOnly)
		{
			mColumnSpec = columnSpec;
			this.GetInputBox().ReadOnly = isReadOnly;
		}

		private void OpenLink_Click(object sender, EventArgs e)
		{
			this.OpenSelection();
		}

		private void OpenLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			this.OpenSelection();
		}

		private void OpenSelection()
		{
			if (mColumnSpec == null)
			{
				return;
			}

			// CurrentRow is cleared before any window opens, so a cancelled search, or a Mode with
			// no case below, leaves no row and calls no handler.
			CurrentRow = null;
			switch (mColumnSpec.Mode)
			{
				case RecordState.Clean:
				case RecordState.Deleted:
					SearchForm searchForm = new SearchForm(mColumnSpec);
					if (searchForm.ShowDialog(this) == DialogResult.OK && searchForm.CurrentPresenter.f())
					{
						// When ugt is set it is taken as the row; otherwise the row from A() is
						// used.
						if (searchForm.CurrentPresenter.ugt == null)
						{
							this.SelectRow(searchForm.CurrentPresenter.A());
						}
						else
						{
							this.SelectRow(searchForm.CurrentPresenter.ugt);
						}
					}
					break;
				case RecordState.Dirty:
					SearchDialog searchDialog = new SearchDialog(mColumnSpec);
					if (searchDialog.ShowDialog(this) == DialogResult.OK && searchDialog.TypedNavigator.c())
					{
						this.SelectRow(searchDialog.TypedNavigator.A());
					}
					break;
			}
		}

		public void AddRowHandler(RowHandler handler)
		{
			mRowHandlers = (RowHandler)Delegate.Combine(mRowHandlers, handler);
		}

		public void RemoveRowHandler(RowHandler handler)
		{
			mRowHandlers = (RowHandler)Delegate.Remove(mRowHandlers, handler);
		}

		private void SelectRow(DataRow row)
		{
			CurrentRow = row;
			// Copying the delegate to a local before the null check means a handler removed in
			// between cannot leave a null to invoke.
			RowHandler handlers = mRowHandlers;
			if (handlers != null)
			{
				handlers(this, row);
			}
		}

		private void InputBox_TextChanged(object sender, EventArgs e)
		{
			// Raising the control's own TextChanged lets code that listens on the control see
			// changes typed into the inner box.
			this.OnTextChanged(e);
			EventHandler handlers = mChangedHandlers;
			if (handlers != null)
			{
				handlers(this, EventArgs.Empty);
			}
		}

		public void ClearText()
		{
			this.SetTextWithTag(string.Empty, null);
		}

		public void SetText(string text)
		{
			this.SetTextWithTag(text, null);
		}

		public void SetTextWithTag(string text, object tag)
		{
			// Setting Text raises TextChanged, so SetText and ClearText also reach the Changed
			// handlers; both also reset Tag to null.
			this.GetInputBox().Text = text;
			this.Tag = tag;
		}

		public void AdjustWidth(int width)
		{
			// With the designed 60-pixel link and a width of 98, the control becomes 158 wide,
			// which is its designed size.
			this.Width = this.GetOpenLink().Width + width;
		}

		private void OpenLink_Paint(object sender, PaintEventArgs e)
		{
			if (this.GetOpenLink().Focused)
			{
				// The focus rectangle is inset from the link's client area: for a 60 by 16 link it
				// spans 53 by 9 pixels, starting at (5, 3).
				ControlPaint.DrawFocusRectangle(e.Graphics, new Rectangle(5, 3, this.GetOpenLink().ClientRectangle.Width - 7, this.GetOpenLink().ClientRectangle.Height - 7));
			}
		}
	}
}
