/*
 * A user control for the general envelope options: envelope and paper choice, which parts to
 * print, which areas to highlight, odd or even pages, and a nested UCEnvelopePlacement. DataLoad
 * copies values from the Settings singleton into the controls and DataSave writes them back, and
 * each also calls the placement control's own method. Choosing an envelope restores that size's
 * saved offsets and frame flag. The page and reversed-printing handlers keep those options from
 * conflicting. Every user change ends in OnChange, which raises ChangeEvent.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Collections;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Summary description for UCCommons.
	/// </summary>
	public class UCCommons : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Label lEnvelope;
		private System.Windows.Forms.Label lPrint;
		private System.Windows.Forms.CheckBox checkFrames;
		private System.Windows.Forms.CheckBox checkIndex;
		private System.Windows.Forms.CheckBox checkFrom;
		public System.Windows.Forms.CheckBox checkDrawLogo;
		private UCEnvelopePlacement ucEnvelopePlacement;
        private System.Windows.Forms.ComboBox cboxEnvelope;
		private System.Windows.Forms.CheckBox checkShowPage;
		private System.Windows.Forms.CheckBox checkShowPrintableArea;
		private System.Windows.Forms.Label lHighlight;
		private System.Windows.Forms.CheckBox checkIgnoreSize;
		private System.Windows.Forms.CheckBox checkPageOdd;
		private System.Windows.Forms.CheckBox checkPageEven;
		private System.Windows.Forms.Label lOddEven;
		public System.Windows.Forms.CheckBox checkShowFieldsArea;
		private System.Windows.Forms.CheckBox checkFixSizeA4;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Paper sizes offered by the printer, used to build the envelope list labels; it may stay
		/// null, in which case no nearest paper is looked up.
		/// </summary>
		public System.Collections.IEnumerable m_PaperSizes = null;

		/// <summary>
		/// Holds no state of its own; it reads and writes the placement control's value.
		/// </summary>
		public bool PrintSomeEnv
		{
			set 
			{
				ucEnvelopePlacement.PrintSomeEnv = value;
			}
			get 
			{
				return ucEnvelopePlacement.PrintSomeEnv;
			}
		}

		public UCCommons()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Placement changes go through ucEnvelopePlacement_ChangeEvent, which can adjust the
			// page checkboxes before ChangeEvent is raised.
			ucEnvelopePlacement.ChangeEvent += new UCEnvelopePlacement.ChangeHandler(ucEnvelopePlacement_ChangeEvent);
		}

		public void DataLoad()
		{
			Settings s = Settings.GetInstance();
			// Both paper-size flags are set before FillPaperSizeCombo because it reads them to
			// build the list labels.
			checkIgnoreSize.Checked = s.AIgnoreSize;
			checkFixSizeA4.Checked = s.AFixSizeA4;
			FillPaperSizeCombo();
			
			ucEnvelopePlacement.DataLoad();
			checkDrawLogo.Checked = s.ADrawLogo;
			// The envelope size enum value is the index into the per-size frames array; this
			// requires an item to be selected in the envelope list.
			int t = Convert.ToInt32(GetCurrentEnvelopeSize());
			checkFrames.Checked = s.arrayADrawFrames[t];
			checkIndex.Checked = s.ADrawBigDigits;
			checkFrom.Checked = s.ADrawFrom;
			checkShowPage.Checked = s.AHighlightPage;
			checkShowPrintableArea.Checked = s.AHighlightPrintableArea;
			checkPageEven.Checked = s.APageEven;
			checkPageOdd.Checked = s.APageOdd;
			checkShowFieldsArea.Checked = s.AShowFieldsArea;
			
			PrintSomeEnv = s.APrintSomeEnv;
        }

		public void DataSave()
		{
			Settings s = Settings.GetInstance();
			s.ADrawLogo = checkDrawLogo.Checked;
			s.ADrawBigDigits = checkIndex.Checked;
			s.ADrawFrom = checkFrom.Checked;
			s.AHighlightPage = checkShowPage.Checked;
			s.AHighlightPrintableArea = checkShowPrintableArea.Checked;
			s.AIgnoreSize = checkIgnoreSize.Checked;
			s.AFixSizeA4 = checkFixSizeA4.Checked;
			s.APageEven = checkPageEven.Checked;
			s.APageOdd = checkPageOdd.Checked;
			s.APrintSomeEnv = PrintSomeEnv;
			s.AEnvelopeSize = GetCurrentEnvelopeSize();
			
			// Frame drawing is stored per envelope size, so the size saved just above selects the
			// slot.
			s.SaveAEnvDrawFrames(checkFrames.Checked, s.AEnvelopeSize);

			s.AShowFieldsArea = checkShowFieldsArea.Checked;

			ucEnvelopePlacement.DataSave();
		}

		/// <summary>
		/// With no selected item the cast yields null and reading Type throws.
		/// </summary>
		public EnvelopeSize GetCurrentEnvelopeSize()
        {
			EnvelopeSpec e = (EnvelopeSpec)cboxEnvelope.SelectedItem;
			return e.Type;
		}

		/// <summary>
		/// Builds the list label from the envelope's paper name and the sheet to print on.
		/// FixSizeA4 wins and gives A4. Otherwise IgnoreSize gives the metrics' PaperSizeA.
		/// Otherwise the nearest size from PaperSizes is used, falling back to PaperSizeA when the
		/// list is null or nothing is found. Example: both flags false and a null list give
		/// PaperSizeA's name.
		/// </summary>
		public static string BuildEnvelopeString(EnvelopeSize envs, IEnumerable PaperSizes, bool IgnoreSize, bool FixSizeA4)
		{
			EnvelopeMetrics em = Factory.Metrics(envs);
			PaperSize ps = em.PaperSize;
			PaperSize psb = null;
			if (PaperSizes != null)
			{
				psb = PrintingUtils.FindNearPaperSize(ps, PaperSizes);
			}

			string s_paper = (IgnoreSize || FixSizeA4) ? (FixSizeA4 ? PrintEnvelopeManager.PaperSizeA4.PaperName : em.PaperSizeA.PaperName) : (psb != null ? psb.PaperName : em.PaperSizeA.PaperName);
			return BuildPaperSizeComboText(ps.PaperName, s_paper, PaperSizes);
		}
		/// <summary>
		/// Same as the overload above, with the two flags taken from the saved settings rather than
		/// from the checkboxes.
		/// </summary>
		public static string BuildEnvelopeString(EnvelopeSize envs, IEnumerable PaperSizes)
		{
			Settings s = Settings.GetInstance();
			return BuildEnvelopeString(envs, PaperSizes, s.AIgnoreSize, s.AFixSizeA4);
		}

		private static string BuildPaperSizeComboText(string EnvelopeName, string PaperName, System.Collections.IEnumerable PaperSizes)
		{
			// Only when a list is given, the chosen sheet is named A3 and the list has no exact A3
			// does the label name A4 instead; otherwise it names the chosen sheet.
			if (!(PaperSizes == null || PaperName != "A3" || PrintingUtils.FindExactPaperKind(PaperKind.A3, PaperSizes) != null))
			{
				return String.Format("{0} - на листе \"A4\" (всё равно не поместится)", EnvelopeName);
			}

			return String.Format("{0} - на листе \"{1}\"", EnvelopeName, PaperName);
		}

		private void FillPaperSizeCombo()
		{
			CustomEnvelopeSpec.FillPaperSizeCombo(cboxEnvelope, m_PaperSizes, checkIgnoreSize.Checked, checkFixSizeA4.Checked);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lEnvelope = new System.Windows.Forms.Label();
			this.lPrint = new System.Windows.Forms.Label();
			this.checkFrames = new System.Windows.Forms.CheckBox();
			this.checkIndex = new System.Windows.Forms.CheckBox();
			this.checkFrom = new System.Windows.Forms.CheckBox();
			this.checkDrawLogo = new System.Windows.Forms.CheckBox();
            this.cboxEnvelope = new System.Windows.Forms.ComboBox();
			this.checkShowPage = new System.Windows.Forms.CheckBox();
			this.checkShowPrintableArea = new System.Windows.Forms.CheckBox();
			this.lHighlight = new System.Windows.Forms.Label();
			this.checkIgnoreSize = new System.Windows.Forms.CheckBox();
			this.checkPageOdd = new System.Windows.Forms.CheckBox();
			this.checkPageEven = new System.Windows.Forms.CheckBox();
			this.lOddEven = new System.Windows.Forms.Label();
			this.checkShowFieldsArea = new System.Windows.Forms.CheckBox();
			this.checkFixSizeA4 = new System.Windows.Forms.CheckBox();
			this.ucEnvelopePlacement = new GALRIRIX.PrintEnvelope.UCEnvelopePlacement();
			this.SuspendLayout();
			// 
			// lEnvelope
			// 
			this.lEnvelope.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lEnvelope.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lEnvelope.Location = new System.Drawing.Point(8, 6);
			this.lEnvelope.Name = "lEnvelope";
			this.lEnvelope.Size = new System.Drawing.Size(60, 20);
			this.lEnvelope.TabIndex = 0;
			this.lEnvelope.Text = "Конверт:";
			this.lEnvelope.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lPrint
			// 
			this.lPrint.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lPrint.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lPrint.Location = new System.Drawing.Point(8, 50);
			this.lPrint.Name = "lPrint";
			this.lPrint.Size = new System.Drawing.Size(64, 16);
			this.lPrint.TabIndex = 3;
			this.lPrint.Text = "Печатать:";
			// 
			// checkFrames
			// 
			this.checkFrames.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkFrames.Location = new System.Drawing.Point(20, 72);
			this.checkFrames.Name = "checkFrames";
			this.checkFrames.Size = new System.Drawing.Size(76, 16);
			this.checkFrames.TabIndex = 4;
			this.checkFrames.Text = "Разметку";
			this.checkFrames.Click += new System.EventHandler(this.checkFrames_Click);
			// 
			// checkIndex
			// 
			this.checkIndex.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkIndex.Location = new System.Drawing.Point(20, 96);
			this.checkIndex.Name = "checkIndex";
			this.checkIndex.Size = new System.Drawing.Size(76, 16);
			this.checkIndex.TabIndex = 5;
			this.checkIndex.Text = "Индекс";
			this.checkIndex.Click += new System.EventHandler(this.checkIndex_Click);
			// 
			// checkFrom
			// 
			this.checkFrom.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkFrom.Location = new System.Drawing.Point(100, 72);
			this.checkFrom.Name = "checkFrom";
			this.checkFrom.Size = new System.Drawing.Size(136, 16);
			this.checkFrom.TabIndex = 6;
			this.checkFrom.Text = "\"От кого\" и \"Откуда\"";
			this.checkFrom.Click += new System.EventHandler(this.checkFrom_Click);
			// 
			// checkDrawLogo
			// 
			this.checkDrawLogo.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkDrawLogo.Location = new System.Drawing.Point(100, 96);
			this.checkDrawLogo.Name = "checkDrawLogo";
			this.checkDrawLogo.Size = new System.Drawing.Size(136, 16);
			this.checkDrawLogo.TabIndex = 7;
			this.checkDrawLogo.Text = "Логотип";
			this.checkDrawLogo.Click += new System.EventHandler(this.checkDrawLogo_Click);
			// 
			// cboxEnvelope
			// 
			this.cboxEnvelope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxEnvelope.Location = new System.Drawing.Point(72, 4);
			this.cboxEnvelope.MaxDropDownItems = 20;
			this.cboxEnvelope.Name = "cboxEnvelope";
			this.cboxEnvelope.Size = new System.Drawing.Size(420, 21);
			this.cboxEnvelope.TabIndex = 1;
			this.cboxEnvelope.SelectedIndexChanged += new System.EventHandler(this.cboxEnvelope_SelectedIndexChanged);
			// 
			// checkShowPage
			// 
			this.checkShowPage.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowPage.Location = new System.Drawing.Point(312, 96);
			this.checkShowPage.Name = "checkShowPage";
			this.checkShowPage.Size = new System.Drawing.Size(180, 16);
			this.checkShowPage.TabIndex = 13;
			this.checkShowPage.Text = "область за конвертом";
			this.checkShowPage.Click += new System.EventHandler(this.checkShowPage_Click);
			// 
			// checkShowPrintableArea
			// 
			this.checkShowPrintableArea.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowPrintableArea.Location = new System.Drawing.Point(312, 72);
			this.checkShowPrintableArea.Name = "checkShowPrintableArea";
			this.checkShowPrintableArea.Size = new System.Drawing.Size(180, 16);
			this.checkShowPrintableArea.TabIndex = 12;
			this.checkShowPrintableArea.Text = "непропечатываемую область";
			this.checkShowPrintableArea.Click += new System.EventHandler(this.checkShowPrintableArea_Click);
			// 
			// lHighlight
			// 
			this.lHighlight.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lHighlight.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lHighlight.Location = new System.Drawing.Point(300, 50);
			this.lHighlight.Name = "lHighlight";
			this.lHighlight.Size = new System.Drawing.Size(92, 16);
			this.lHighlight.TabIndex = 11;
			this.lHighlight.Text = "Подсвечивать:";
			// 
			// checkIgnoreSize
			// 
			this.checkIgnoreSize.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkIgnoreSize.Location = new System.Drawing.Point(72, 30);
			this.checkIgnoreSize.Name = "checkIgnoreSize";
			this.checkIgnoreSize.Size = new System.Drawing.Size(234, 16);
			this.checkIgnoreSize.TabIndex = 2;
			this.checkIgnoreSize.Text = "Игнорировать точный размер бумаги";
			this.checkIgnoreSize.Click += new System.EventHandler(this.checkIgnoreSize_Click);
			// 
			// checkPageOdd
			// 
			this.checkPageOdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkPageOdd.Location = new System.Drawing.Point(100, 120);
			this.checkPageOdd.Name = "checkPageOdd";
			this.checkPageOdd.Size = new System.Drawing.Size(70, 16);
			this.checkPageOdd.TabIndex = 10;
			this.checkPageOdd.Text = "нечётные";
			this.checkPageOdd.Click += new System.EventHandler(this.checkPageOdd_Click);
			// 
			// checkPageEven
			// 
			this.checkPageEven.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkPageEven.Location = new System.Drawing.Point(176, 120);
			this.checkPageEven.Name = "checkPageEven";
			this.checkPageEven.Size = new System.Drawing.Size(60, 16);
			this.checkPageEven.TabIndex = 9;
			this.checkPageEven.Text = "чётные";
			this.checkPageEven.Click += new System.EventHandler(this.checkPageEven_Click);
			// 
			// lOddEven
			// 
			this.lOddEven.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lOddEven.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lOddEven.Location = new System.Drawing.Point(20, 120);
			this.lOddEven.Name = "lOddEven";
			this.lOddEven.Size = new System.Drawing.Size(80, 16);
			this.lOddEven.TabIndex = 8;
			this.lOddEven.Text = "Печатать стр.:";
			// 
			// checkShowFieldsArea
			// 
			this.checkShowFieldsArea.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkShowFieldsArea.Location = new System.Drawing.Point(312, 120);
			this.checkShowFieldsArea.Name = "checkShowFieldsArea";
			this.checkShowFieldsArea.Size = new System.Drawing.Size(180, 16);
			this.checkShowFieldsArea.TabIndex = 15;
			this.checkShowFieldsArea.Text = "заполняемые поля";
			this.checkShowFieldsArea.Click += new System.EventHandler(this.checkShowFieldsArea_Click);
			// 
			// checkFixSizeA4
			// 
			this.checkFixSizeA4.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkFixSizeA4.Location = new System.Drawing.Point(312, 30);
			this.checkFixSizeA4.Name = "checkFixSizeA4";
			this.checkFixSizeA4.Size = new System.Drawing.Size(163, 16);
			this.checkFixSizeA4.TabIndex = 16;
			this.checkFixSizeA4.Text = "Зафиксировать размер A4";
			this.checkFixSizeA4.CheckedChanged += new System.EventHandler(this.checkFixSizeA4_CheckedChanged);
			// 
			// ucEnvelopePlacement
			// 
			this.ucEnvelopePlacement.AlignX = GALRIRIX.PrintEnvelope.AlignMode.Right;
			this.ucEnvelopePlacement.AlignY = GALRIRIX.PrintEnvelope.AlignMode.Right;
			this.ucEnvelopePlacement.EvenOdd = false;
			this.ucEnvelopePlacement.Location = new System.Drawing.Point(3, 136);
			this.ucEnvelopePlacement.Name = "ucEnvelopePlacement";
			this.ucEnvelopePlacement.PrintReversed = false;
			this.ucEnvelopePlacement.PrintSomeEnv = false;
			this.ucEnvelopePlacement.Size = new System.Drawing.Size(475, 141);
			this.ucEnvelopePlacement.TabIndex = 14;
			this.ucEnvelopePlacement.Transpose = false;
			this.ucEnvelopePlacement.X = 999;
			this.ucEnvelopePlacement.Y = 999;
			// 
			// UCCommons
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.checkFixSizeA4,
																		  this.checkShowFieldsArea,
																		  this.lOddEven,
																		  this.checkPageEven,
																		  this.checkPageOdd,
																		  this.checkIgnoreSize,
																		  this.lHighlight,
																		  this.checkShowPrintableArea,
																		  this.checkShowPage,
																		  this.cboxEnvelope,
																		  this.ucEnvelopePlacement,
																		  this.checkDrawLogo,
																		  this.checkFrom,
																		  this.checkIndex,
																		  this.checkFrames,
																		  this.lPrint,
																		  this.lEnvelope});
			this.Name = "UCCommons";
			this.Size = new System.Drawing.Size(500, 280);
			this.ResumeLayout(false);

		}
		#endregion

		public delegate void ChangeHandler();
		public event ChangeHandler ChangeEvent;

		private void OnChange()
		{
			if (ChangeEvent != null)
			{
				ChangeEvent();
			}
		}

		/// <summary>
		/// When reversed printing is on and the envelope has a second page, printing both odd and
		/// even pages is not kept: even pages are switched off in the checkbox and in Settings.
		/// Setting Checked in code does not raise Click, so checkPageEven_Click does not run here.
		/// </summary>
		private void ucEnvelopePlacement_ChangeEvent()
		{
			if (ucEnvelopePlacement.PrintReversed)
			{
				EnvelopeSpec e = (EnvelopeSpec)cboxEnvelope.SelectedItem;
				Settings s = Settings.GetInstance();
				if (checkPageEven.Checked && checkPageOdd.Checked && EnvelopeMetrics.HasSecondPage(e.Type))
				{
					checkPageEven.Checked = false;
					s.APageEven = false;
				}
			}
			OnChange();
		}

		private void checkFrames_Click(object sender, System.EventArgs e)
		{
			OnChange();
		}

		private void checkFrom_Click(object sender, System.EventArgs e)
		{
			OnChange();
		}

		private void checkIndex_Click(object sender, System.EventArgs e)
		{
			OnChange();
		}

		private void checkDrawLogo_Click(object sender, System.EventArgs e)
		{
			OnChange();
		}

		private void checkShowPrintableArea_Click(object sender, System.EventArgs e)
		{
			OnChange();
		}

		private void checkShowPage_Click(object sender, System.EventArgs e)
		{
			OnChange();
		}

        private void cboxEnvelope_SelectedIndexChanged(object sender, System.EventArgs e)
        {
			Settings s = Settings.GetInstance();
			EnvelopeSpec env = (EnvelopeSpec)cboxEnvelope.SelectedItem;
			// Envelopes with a second page default to odd pages only; all others print both.
			if (EnvelopeMetrics.HasSecondPage(env.Type))
			{
				checkPageOdd.Checked = true;
				checkPageEven.Checked = false;
			}
			else
			{
				checkPageOdd.Checked = true;
				checkPageEven.Checked = true;
			}

			// The custom blank manager follows the selected item's iCustomBlank, and the index it
			// ends up with is what gets stored.
			CustomBlank.Manager cbm = CustomBlank.Manager.Instance;
			cbm.CurrentIndex = env.iCustomBlank;
			s.ACustomBlankIndex = cbm.CurrentIndex;

            // Offsets and the frame flag are kept per envelope size and indexed by the enum value,
            // so switching envelopes restores that size's saved values.
            int t = Convert.ToInt32(GetCurrentEnvelopeSize());
			ucEnvelopePlacement.X = s.arrayAXEnvOffset[t];
			ucEnvelopePlacement.Y = s.arrayAYEnvOffset[t];
			
			int i_cur_add = (int)env.Type;
			checkFrames.Checked = s.arrayADrawFrames[i_cur_add];

			s.AEnvelopeSize = (cboxEnvelope.SelectedItem as EnvelopeSpec).Type;
			OnChange();
        }

		private void checkIgnoreSize_Click(object sender, System.EventArgs e)
		{
			// The list labels depend on this flag, so the list is rebuilt.
			FillPaperSizeCombo();
			OnChange();
		}

		private void checkPageOdd_Click(object sender, System.EventArgs e)
		{
			EnvelopeSpec env = (EnvelopeSpec)cboxEnvelope.SelectedItem;
			Settings s = Settings.GetInstance();
			// Mirror of ucEnvelopePlacement_ChangeEvent: if the user ends up with both page kinds
			// on a two-page envelope while reversed printing is on, reversed printing is turned
			// off instead.
			if (checkPageEven.Checked && checkPageOdd.Checked && ucEnvelopePlacement.PrintReversed && EnvelopeMetrics.HasSecondPage(env.Type))
			{
				s.APrintReversed = false;
				ucEnvelopePlacement.PrintReversed = false;
			}
			OnChange();
		}

		private void checkPageEven_Click(object sender, System.EventArgs e)
		{
			EnvelopeSpec env = (EnvelopeSpec)cboxEnvelope.SelectedItem;
			Settings s = Settings.GetInstance();
			// Same rule as in checkPageOdd_Click.
			if (checkPageEven.Checked && checkPageOdd.Checked && ucEnvelopePlacement.PrintReversed && EnvelopeMetrics.HasSecondPage(env.Type))
			{
				s.APrintReversed = false;
				ucEnvelopePlacement.PrintReversed = false;
			}
			OnChange();
		}

		private void checkShowFieldsArea_Click(object sender, System.EventArgs e)
		{
			OnChange();
		}
		
		private void checkFixSizeA4_CheckedChanged(object sender, System.EventArgs e)
		{
			// Fixing A4 overrides the ignore-size choice in BuildEnvelopeString, so that checkbox
			// is disabled while A4 is fixed. CheckedChanged also fires when DataLoad sets Checked,
			// so the list is rebuilt then as well.
			checkIgnoreSize.Enabled = !checkFixSizeA4.Checked;
			FillPaperSizeCombo();
			OnChange();
		}
	}
}
