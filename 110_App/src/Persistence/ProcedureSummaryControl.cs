/*
 * User control that shows a Результаты record as a multi-line link and lets the user edit it in
 * ProcedureEditDialog. It keeps a private copy of the results: LoadResults copies in, and
 * SaveResults copies out. A confirmed dialog writes into the copy, refreshes the link and raises
 * the results-changed handler. The link is Firebrick when the copy fails Valid() and blue
 * otherwise.
 */
using System;
using System.Text;
using System.Windows.Forms;
using App.Resources;
using OBVEVO.Domain.FA;
namespace Persistence
{
	public class ProcedureSummaryControl : UserControl
	{
		public delegate void ResultsChangedHandler(Результаты result);
		/// <summary>
		/// Working copy: LoadResults and SaveResults go through CopyFromTo, while the changed
		/// handler receives this instance itself.
		/// </summary>
		private Результаты Z_результаты = new Результаты();
		public string DialogTitle;
		public Тип_процедуры procedureType = Тип_процедуры.РД;
		private ResultsChangedHandler resultsChanged;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.LinkLabel linkLabelResults;

		public ProcedureSummaryControl()
		{
			this.InitializeComponent();
			UpdateLink();
		}

		public void LoadResults(Результаты результаты)
		{
			Результаты.CopyFromTo(результаты, Z_результаты);
			UpdateLink();
		}

		public void SaveResults(Результаты результаты)
		{
			Результаты.CopyFromTo(Z_результаты, результаты);
		}

		private void UpdateLink()
		{
			linkLabelResults.Text = (BuildSummary(Z_результаты));
			linkLabelResults.LinkColor = (Z_результаты.Valid() ? System.Drawing.Color.Blue : System.Drawing.Color.Firebrick);
		}

		private void linkLabelResults_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			// DialogTitle is passed as the court-act date argument, so it is appended to the
			// dialog caption after the date prefix.
			using (ProcedureEditDialog dialog = new ProcedureEditDialog(procedureType, DialogTitle))
			{
				dialog.ApplyResults(Z_результаты);
				DialogResult dialogResult = dialog.ShowDialog(this);
				// Cancel leaves the copy, the link and subscribers untouched.
				if (dialogResult == DialogResult.OK)
				{
					dialog.CollectResults(Z_результаты);
					UpdateLink();
					resultsChanged?.Invoke(Z_результаты);
				}
			}
		}

		private void ProcedureSummaryControl_Resize(object sender, EventArgs e)
		{
			System.Drawing.Size size = base.Size;
			// Keeps the auto-sized link 30 pixels narrower than the control so its text wraps, and
			// a height of 0 leaves height unlimited; a 400-pixel-wide control gives a 370-pixel
			// limit.
			linkLabelResults.MaximumSize = new System.Drawing.Size(size.Width - 30, 0);
		}

		/// <summary>
		/// Builds four sections, each a header line and then the value prefix with uppercased
		/// option text, separated by blank lines. The petition lookup gets перейти_к so transition
		/// items resolve to the right procedure. A Не_средства_должника source shows the user's
		/// free text instead of a table entry.
		/// </summary>
		private static string BuildSummary(Результаты результаты)
		{
			StringBuilder stringBuilder = new StringBuilder();
			string text = StringTable.SummaryValuePrefix();
			stringBuilder.AppendLine(StringTable.SummaryFundsHeader());
			stringBuilder.AppendLine(text + ChoiceTables.GetText<Средств>(результаты.средств, ChoiceTables.SeizableAssetOptions, Тип_процедуры.Неопределено).ToUpper());
			stringBuilder.AppendLine();
			stringBuilder.AppendLine(StringTable.SummaryRecoveryHeader());
			stringBuilder.AppendLine(text + ChoiceTables.GetText<Восстановить>(результаты.восстановить, ChoiceTables.RecoveryOptions, Тип_процедуры.Неопределено).ToUpper());
			stringBuilder.AppendLine();
			stringBuilder.AppendLine(StringTable.SummaryPetitionHeader());
			StringBuilder stringBuilder2 = stringBuilder;
			string value = text;
			Ходатайствовать petition = результаты.ходатайствовать;
			LabeledOption<Ходатайствовать>[] options = ChoiceTables.ProcedureRequestOptions;
			stringBuilder2.AppendLine(value + ChoiceTables.GetText<Ходатайствовать>(petition, options, результаты.перейти_к).ToUpper());
			stringBuilder.AppendLine();
			stringBuilder.AppendLine(StringTable.SummarySourceHeader());
			stringBuilder.AppendLine(text + ((результаты.источник == Источник.Не_средства_должника) ? результаты.другой_источник : ChoiceTables.GetText<Источник>(результаты.источник, ChoiceTables.AssetSourceOptions, Тип_процедуры.Неопределено)).ToUpper());
			return stringBuilder.ToString();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		public void AddResultsChangedHandler(ResultsChangedHandler obj)
		{
			// Lock-free subscribe: combine with the current delegate and publish with
			// CompareExchange, retrying if another thread replaced the field in between.
			ResultsChangedHandler handler = resultsChanged;
			ResultsChangedHandler val;
			do
			{
				val = handler;
				ResultsChangedHandler value = (ResultsChangedHandler)System.Delegate.Combine(val, obj);
				handler = System.Threading.Interlocked.CompareExchange(ref resultsChanged, value, val);
			}
			while ((object)handler != val);
		}

		public void RemoveResultsChangedHandler(ResultsChangedHandler obj)
		{
			// Same retry loop as AddResultsChangedHandler, using Delegate.Remove.
			ResultsChangedHandler handler = resultsChanged;
			ResultsChangedHandler val;
			do
			{
				val = handler;
				ResultsChangedHandler value = (ResultsChangedHandler)System.Delegate.Remove(val, obj);
				handler = System.Threading.Interlocked.CompareExchange(ref resultsChanged, value, val);
			}
			while ((object)handler != val);
		}

		private void InitializeComponent()
		{
			linkLabelResults = new System.Windows.Forms.LinkLabel();
			base.SuspendLayout();
			linkLabelResults.AutoSize = true;
			linkLabelResults.Location = new System.Drawing.Point(0, 0);
			linkLabelResults.MaximumSize = new System.Drawing.Size(150, 0);
			linkLabelResults.Name = StringTable.ResultsLinkName();
			linkLabelResults.Size = new System.Drawing.Size(143, 26);
			linkLabelResults.TabIndex = 0;
			linkLabelResults.TabStop = true;
			linkLabelResults.Text = StringTable.ResultsLinkText();
			linkLabelResults.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(linkLabelResults_LinkClicked);
			AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			base.Controls.Add(linkLabelResults);
			base.Name = StringTable.ProcedureSummaryControlName();
			base.Resize += new System.EventHandler(ProcedureSummaryControl_Resize);
			base.ResumeLayout(false);
			base.PerformLayout();
		}
	}
}
