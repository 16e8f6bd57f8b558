/*
 * A wizard step control that reads one block of source rows into a DataTable on a worker thread,
 * turns each row into a preview item through overridable hooks, and shows the items in a grid
 * where the user approves or rejects them one at a time or in bulk. DataLoad must run first: it
 * stores the source, settings and block size, then runs FixParsers, SrcTableLoad and ApplyParsers
 * before rebinding the grid, so srctable, subj_list and columnvaluesmap exist before GridStyleMap
 * and the status methods index into them. Each status change is written to the PreviewRowBase item
 * in subj_list and then recoloured in the grid row with the same index, so grid row order must
 * match subj_list order. Selecting a single row swaps in a PanelItem editor chosen by the item's
 * type, and the previous item's edits are saved first. DoOkAll rereads every remaining row,
 * reparses them and approves each parsable one automatically.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Xceed.Grid;

using OBVEVO.Common.CS;
using System.Threading;


namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for Step_ParseRowsBase.
	/// </summary>
	public class Step_ParseRowsBase : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;

		private System.Windows.Forms.Button btnApproveAll;
		private System.Windows.Forms.Button btnClearAll;
		private System.Windows.Forms.Button btnReject;
		private System.Windows.Forms.Button btnApprove;
		private Xceed.Grid.GridControl grid;
		private Xceed.Grid.GroupByRow txtRow1;
		private Xceed.Grid.ColumnManagerRow txtCol1;
		private Xceed.Grid.DataRow txtData;
		private System.Windows.Forms.Label lRowNumber;
		private System.Windows.Forms.NumericUpDown txtRowNumber;
		private System.Windows.Forms.Button btnOkAll;

		/// <summary>
		/// Raw rows of the loaded block; row j here corresponds to subj_list[j] and to grid row j.
		/// </summary>
		private System.Data.DataTable srctable;
		/// <summary>
		/// One PreviewRowBase per srctable row, in the same order; this list is the grid's data
		/// source.
		/// </summary>
		private System.Collections.ArrayList subj_list;
		private int[] columnvaluesmap; // индекс колонки file_info => индекс колонки настроек
		protected ISource m_Source;
		protected SettingsBase m_Settings;
		/// <summary>
		/// Block size passed to DataLoad; it limits how many rows a block read takes and is used to
		/// compute the block number shown in lblsrc.
		/// </summary>
		private int RowsPerBlock = 0;
		
		/// <summary>
		/// Name of the bound status column and its cells; GridStyleMap and GridUpdateStatusAt look
		/// it up by this name.
		/// </summary>
		private string ColStatus = "Approved";

		/// <summary>
		/// Baseline colour passed to StatusBackColor; GridStyleMap replaces it with the grid's own
		/// BackColor.
		/// </summary>
		private System.Drawing.Color _SysColorWindow = System.Drawing.Color.FromName("Window");
		private System.Windows.Forms.Label lblsrc;
		private System.Windows.Forms.Label lblsrc1;
		private System.Windows.Forms.Label lblsrc2;
		private System.Windows.Forms.Panel pnlTop;
		private System.Windows.Forms.Panel pnlGrid;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Panel pnlView;
		public System.Windows.Forms.Panel pnl;	

		/// <summary>
		/// Supplies the time stamped into import notes in ApplyParsers; it is public and static, so
		/// replacing it affects every instance.
		/// </summary>
		public static ITimeProvider m_TimeProvider = new SimpleTimeProvider();

		/// <summary>
		/// LoadGrid runs after InitializeComponent because it needs pnlGrid and the designer-built
		/// template and header rows. At this point ucontrol is null, so LoadPanelItem only runs its
		/// finally block over an empty pnlView.
		/// </summary>
		public Step_ParseRowsBase()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			LoadGrid();
			LoadPanelItem();
		}

		/// <summary>
		/// The host step container, found as the parent of pnl; it is null when that parent does
		/// not implement IStepAssembly, and the callers check for this.
		/// </summary>
		protected IStepAssembly StepAssembly
		{
			get
			{
				return this.pnl.Parent as IStepAssembly;
			}
		}

		/// <summary>
		/// Fallback editor selector, used when the host has no selector of its own; the base
		/// returns null, which means no editor panel.
		/// </summary>
		protected virtual ISelectPanelItem DefaultSelectPanelItem
		{
			get
			{
				return null;
			}
		}

		/// <summary>
		/// Read by GridStyleMap to show or hide the Name column; IsVisibleFieldType does the same
		/// for the Type column.
		/// </summary>
		protected virtual bool IsVisibleFieldName
		{
			get
			{
				return true;
			}
		}

		protected virtual bool IsVisibleFieldType
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Prefers the selector from the host's import settings and falls back to
		/// DefaultSelectPanelItem when the host, its settings or its selector is missing; returns
		/// null when neither exists.
		/// </summary>
		protected PanelItem GetPanelItem(System.Type type)
		{
			ISelectPanelItem selectPanel = null;
			if (this.StepAssembly == null || this.StepAssembly.ImportSettings == null || this.StepAssembly.ImportSettings.SelectPanelItem == null)
			{
				selectPanel = this.DefaultSelectPanelItem;
			}
			else
			{
				selectPanel = this.StepAssembly.ImportSettings.SelectPanelItem;
			}
			if (selectPanel != null)
				return selectPanel.SelectPanel(type);
			else
				return null;
		}

		/// <summary>
		/// The grid is built in code and reuses the designer's data row template and header rows;
		/// ReloadGrid adds those rows back after a Clear.
		/// </summary>
		protected void LoadGrid()
		{			
			this.grid = new Xceed.Grid.GridControl();
			this.grid.AllowCellNavigation = true;
			this.grid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.grid.DataRowTemplate = this.txtData;
			this.grid.FixedHeaderRows.Add(this.txtRow1);
			this.grid.FixedHeaderRows.Add(this.txtCol1);
			this.grid.HideSelection = false;
			this.grid.InactiveSelectionBackColor = System.Drawing.SystemColors.InactiveCaption;
			this.grid.Name = "grid";
			this.grid.TabIndex = 7;
			this.grid.SelectedRowsChanged += new System.EventHandler(this.grid_SelectedRowsChanged);
			this.pnlGrid.Controls.Add(this.grid);
			this.pnlGrid.Padding = new Padding(20, 0, 20, 0);		
		}

		/// <summary>
		/// Editor for the currently selected preview item; LoadNewPanelItem replaces it on each
		/// single-row selection.
		/// </summary>
		private PanelItem ucontrol;

		/// <summary>
		/// The finally block runs even on the early return for a null editor, so an old editor is
		/// still removed when the new item has none.
		/// </summary>
		protected void LoadPanelItem()
		{
			try
			{
				if (ucontrol == null)
					return;
				ucontrol.Dock = DockStyle.Fill;
				ucontrol.AutoScroll = false;
				ucontrol.Name = "ucontrol";
				ucontrol.TabIndex = 9;                

				// pnlView is docked at the bottom, so giving it the editor's size makes its height
				// follow the editor.
				this.pnlView.Size = ucontrol.Size;
				this.pnlView.Controls.Add(this.ucontrol);
			}
			finally
			{
				// The new editor is added after the old one, so the first control other than
				// ucontrol is the previous editor; only one control is removed per call.
				var firstControl = this.pnlView.Controls.Cast<Control>().FirstOrDefault(m=>!m.Equals(this.ucontrol));
				if (firstControl != null)
				{
					this.pnlView.Controls.Remove(firstControl);
				}
				this.pnlView.ResumeLayout(true);
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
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
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblsrc2 = new System.Windows.Forms.Label();
			this.lblsrc = new System.Windows.Forms.Label();
			this.lblsrc1 = new System.Windows.Forms.Label();
			this.btnOkAll = new System.Windows.Forms.Button();
			this.btnApprove = new System.Windows.Forms.Button();
			this.btnReject = new System.Windows.Forms.Button();
			this.txtRowNumber = new System.Windows.Forms.NumericUpDown();
			this.lRowNumber = new System.Windows.Forms.Label();
			this.btnClearAll = new System.Windows.Forms.Button();
			this.btnApproveAll = new System.Windows.Forms.Button();
			this.txtData = new Xceed.Grid.DataRow();
			this.txtRow1 = new Xceed.Grid.GroupByRow();
			this.txtCol1 = new Xceed.Grid.ColumnManagerRow();
			this.pnlTop = new System.Windows.Forms.Panel();
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.pnlView = new System.Windows.Forms.Panel();
			this.pnl = new System.Windows.Forms.Panel();
			((System.ComponentModel.ISupportInitialize)(this.txtRowNumber)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtData)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.txtCol1)).BeginInit();
			this.pnlTop.SuspendLayout();
			this.pnlBottom.SuspendLayout();
			this.pnl.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblsrc2
			// 
			this.lblsrc2.Location = new System.Drawing.Point(151, 10);
			this.lblsrc2.Name = "lblsrc2";
			this.lblsrc2.Size = new System.Drawing.Size(100, 16);
			this.lblsrc2.TabIndex = 19;
			this.lblsrc2.Text = "из 5";
			// 
			// lblsrc
			// 
			this.lblsrc.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lblsrc.Location = new System.Drawing.Point(139, 8);
			this.lblsrc.Name = "lblsrc";
			this.lblsrc.Size = new System.Drawing.Size(84, 16);
			this.lblsrc.TabIndex = 18;
			this.lblsrc.Text = "2";
			this.lblsrc.TextChanged += new System.EventHandler(this.lblsrc_TextChanged);
			// 
			// lblsrc1
			// 
			this.lblsrc1.Location = new System.Drawing.Point(3, 10);
			this.lblsrc1.Name = "lblsrc1";
			this.lblsrc1.Size = new System.Drawing.Size(141, 16);
			this.lblsrc1.TabIndex = 17;
			this.lblsrc1.Text = "Исходные данные порции";
			// 
			// btnOkAll
			// 
			this.btnOkAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnOkAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOkAll.Location = new System.Drawing.Point(264, 37);
			this.btnOkAll.Name = "btnOkAll";
			this.btnOkAll.Size = new System.Drawing.Size(207, 24);
			this.btnOkAll.TabIndex = 10;
			this.btnOkAll.Text = "Импортировать все автоматически";
			this.btnOkAll.Click += new System.EventHandler(this.btnOkAll_Click);
			// 
			// btnApproveAll
			// 
			this.btnApproveAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnApproveAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnApproveAll.Location = new System.Drawing.Point(139, 37);
			this.btnApproveAll.Name = "btnApproveAll";
			this.btnApproveAll.Size = new System.Drawing.Size(117, 24);
			this.btnApproveAll.TabIndex = 2;
			this.btnApproveAll.Text = "Принять порцию";
			this.btnApproveAll.Click += new System.EventHandler(this.btnApproveAll_Click);
			// 
			// btnReject
			// 
			this.btnReject.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnReject.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnReject.Location = new System.Drawing.Point(640, 11);
			this.btnReject.Name = "btnReject";
			this.btnReject.Size = new System.Drawing.Size(85, 24);
			this.btnReject.TabIndex = 1;
			this.btnReject.Text = "Пропустить";
			this.btnReject.Click += new System.EventHandler(this.btnReject_Click);
			// 
			// btnApprove
			// 
			this.btnApprove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnApprove.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnApprove.Location = new System.Drawing.Point(548, 11);
			this.btnApprove.Name = "btnApprove";
			this.btnApprove.Size = new System.Drawing.Size(85, 24);
			this.btnApprove.TabIndex = 0;
			this.btnApprove.Text = "Принять";
			this.btnApprove.Click += new System.EventHandler(this.btnApprove_Click);
			// 
			// txtRowNumber
			// 
			this.txtRowNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.txtRowNumber.Location = new System.Drawing.Point(494, 11);
			this.txtRowNumber.Maximum = new decimal(new int[] {
			1000000000,
			0,
			0,
			0});
			this.txtRowNumber.Minimum = new decimal(new int[] {
			1,
			0,
			0,
			0});
			this.txtRowNumber.Name = "txtRowNumber";
			this.txtRowNumber.Size = new System.Drawing.Size(48, 20);
			this.txtRowNumber.TabIndex = 3;
			this.txtRowNumber.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.txtRowNumber.Value = new decimal(new int[] {
			1,
			0,
			0,
			0});
			this.txtRowNumber.ValueChanged += new EventHandler(this.thisUD_ValueChanged);
			// 
			// lRowNumber
			// 
			this.lRowNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.lRowNumber.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lRowNumber.Location = new System.Drawing.Point(150, 8);
			this.lRowNumber.Name = "lRowNumber";
			this.lRowNumber.Size = new System.Drawing.Size(344, 23);
			this.lRowNumber.TabIndex = 4;
			this.lRowNumber.Text = "Обработка строк 100000-100000 из 1000000, текущая строка №";
			this.lRowNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// btnClearAll
			// 
			this.btnClearAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnClearAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnClearAll.Location = new System.Drawing.Point(14, 37);
			this.btnClearAll.Name = "btnClearAll";
			this.btnClearAll.Size = new System.Drawing.Size(117, 24);
			this.btnClearAll.TabIndex = 5;
			this.btnClearAll.Text = "Очистить порцию";
			this.btnClearAll.Click += new System.EventHandler(this.btnClearAll_Click);
			// 
			// txtData
			// 
			this.txtData.AutoHeightMode = Xceed.Grid.AutoHeightMode.MultiLine;
			// 
			// txtRow1
			// 
			this.txtRow1.AllowSort = false;
			this.txtRow1.Visible = false;
			// 
			// txtCol1
			// 
			this.txtCol1.AllowSort = false;
			// 
			// pnlTop
			// 
			this.pnlTop.Controls.Add(this.lblsrc2);
			this.pnlTop.Controls.Add(this.lblsrc1);
			this.pnlTop.Controls.Add(this.lblsrc);
			this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnlTop.Location = new System.Drawing.Point(0, 0);
			this.pnlTop.Name = "pnlTop";
			this.pnlTop.Size = new System.Drawing.Size(738, 38);
			this.pnlTop.TabIndex = 1;
			// 
			// pnlGrid
			// 
			this.pnlGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlGrid.Location = new System.Drawing.Point(0, 38);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(738, 0);
			this.pnlGrid.TabIndex = 2;
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnOkAll);
			this.pnlBottom.Controls.Add(this.btnClearAll);
			this.pnlBottom.Controls.Add(this.btnApprove);
			this.pnlBottom.Controls.Add(this.btnApproveAll);
			this.pnlBottom.Controls.Add(this.btnReject);
			this.pnlBottom.Controls.Add(this.txtRowNumber);
			this.pnlBottom.Controls.Add(this.lRowNumber);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Location = new System.Drawing.Point(0, 67);
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(738, 73);
			this.pnlBottom.TabIndex = 3;
			// 
			// pnlView
			// 
			this.pnlView.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlView.Location = new System.Drawing.Point(0, -73);
			this.pnlView.Name = "pnlView";
			this.pnlView.Size = new System.Drawing.Size(738, 140);
			this.pnlView.TabIndex = 4;
			// 
			// pnl
			// 
			this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnl.Controls.Add(this.pnlGrid);
			this.pnl.Controls.Add(this.pnlView);
			this.pnl.Controls.Add(this.pnlBottom);
			this.pnl.Controls.Add(this.pnlTop);
			this.pnl.Location = new System.Drawing.Point(0, 289);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(738, 140);
			this.pnl.TabIndex = 4;
			// 
			// Step_ParseRowsBase
			// 
			this.Controls.Add(this.pnl);
			this.Name = "Step_ParseRowsBase";
			this.Size = new System.Drawing.Size(738, 502);
			((System.ComponentModel.ISupportInitialize)(this.txtRowNumber)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtData)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.txtCol1)).EndInit();
			this.pnlTop.ResumeLayout(false);
			this.pnlBottom.ResumeLayout(false);
			this.pnl.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Clear drops the template and header rows along with the data, so they are attached
		/// again; both callers wrap this in BeginInit/EndInit.
		/// </summary>
		private void ReloadGrid()
		{
			this.grid.Clear();
			this.grid.DataRowTemplate = this.txtData;
			this.grid.FixedHeaderRows.Add(this.txtRow1);
			this.grid.FixedHeaderRows.Add(this.txtCol1);
		}

		// download block
		public void DataLoad(SettingsBase settings, ISource source, int RowsPerBlock)
		{
			try
			{
				m_Source = source;
				m_Settings = settings;
				this.RowsPerBlock = RowsPerBlock;
				// FixParsers runs before ApplyParsers, which builds columnvaluesmap from the
				// columns whose Parsers list is non-empty.
				this.FixParsers();
				this.SrcTableLoad(m_Settings.saved_line);
				this.ApplyParsers(m_Settings.saved_line);
				this.grid.BeginInit();
				ReloadGrid();
				// Binding subj_list creates one grid column per public member of the preview
				// items; GridStyleMap then picks and orders them.
				this.grid.DataSource = this.subj_list;

				this.GridStyleMap(this.grid.Columns);
				foreach (Cell cell in (this.grid.DataRowTemplate as Xceed.Grid.CellRow).Cells)
				{					
					cell.KeyDown +=new System.Windows.Forms.KeyEventHandler(this.Cell_KeyDown);
				}
				this.grid.EndInit();

				this.GridUpdateStatuses();
				// The spinner shows 1-based absolute line numbers: with saved_line 200, first_line
				// 1 and 50 items, the range is 202 to 251, and grid row 0 maps to 202.
				this.txtRowNumber.Minimum = (m_Settings.saved_line + m_Settings.first_line) + 1;
				this.txtRowNumber.Maximum = (m_Settings.saved_line + m_Settings.first_line) + subj_list.Count;
				this.txtRowNumber.Value = this.txtRowNumber.Minimum;

				// Block number from the saved line: saved_line 200 with RowsPerBlock 100 gives
				// ceil(201/100) = 3. Setting Text fires lblsrc_TextChanged, which moves lblsrc2.
				this.lblsrc.Text = ((int)System.Math.Ceiling((double)(m_Settings.saved_line + 1) / (double)this.RowsPerBlock)).ToString();

				int nSrcCount  = m_Source.Count;				
				this.lRowNumber.Text = string.Format("Обработка строк {0}-{1} из {2}, текущая строка №", this.txtRowNumber.Minimum, this.txtRowNumber.Maximum, nSrcCount);

				// Selects and scrolls to the first row of the new block.
				this.btnSubjectSelect(0);
			}
			catch(Exception e) { System.Console.WriteLine(e.ToString()); MessageBox.Show(e.Message); }
		}

		/// <summary>
		/// Always reads into a fresh table, because FillDataTable_Threaded adds the source's
		/// columns to whatever table it is given.
		/// </summary>
		private void SrcTableLoad(int LineNo)
		{
			this.srctable = new System.Data.DataTable();
			this.FillDataTableWithBlock(m_Source, this.srctable, LineNo);			
		}

		/// <summary>
		/// Reads from LineNo to the end of the source without the block limit;
		/// FillDataTableWithBlock stops at RowsPerBlock rows.
		/// </summary>
		public void FillDataTableWithRest(ISource source, System.Data.DataTable table, int LineNo)
		{
			this.FillDataTable(source, table, LineNo, false);
		}
		public void FillDataTableWithBlock(ISource source, System.Data.DataTable table, int LineNo)
		{
			this.FillDataTable(source, table, LineNo, true);
		}

		/// <summary>
		/// Arguments travel to the worker through the Settings_FillDataTable_* fields. The UI
		/// thread then polls the busy flag and pumps messages so the window stays responsive while
		/// the waiter shows.
		/// </summary>
		private void FillDataTable(ISource source, System.Data.DataTable table, int LineNo, bool cutBlock)
		{
			if (this.StepAssembly != null)
			{
				this.StepAssembly.ShowWaiter();
			}

			this.Settings_FillDataTable_IsThreadWorking = true;
			this.Settings_FillDataTable_cutBlock = cutBlock;
			this.Settings_FillDataTable_Source = source;
			this.Settings_FillDataTable_Table = table;
			this.Settings_FillDataTable_LineNo = LineNo;
			this.Settings_FillDataTable_Error = null;
			System.Threading.Thread thr =  new Thread(new System.Threading.ThreadStart(this.FillDataTable_Threaded));						
			thr.Start();


			// Because DoEvents lets clicks run during the read, btnApproveAll_Click and
			// btnOkAll_Click check the busy flag and return early.
			while (this.Settings_FillDataTable_IsThreadWorking)
			{
				System.Threading.Thread.Sleep(10);
				System.Windows.Forms.Application.DoEvents();
			}

			this.Settings_FillDataTable_Source = null;
			this.Settings_FillDataTable_Table = null;

			if (this.StepAssembly != null)
			{
				this.StepAssembly.HideWaiter();
			}

			// A worker failure is cleared from the field and rethrown on the UI thread, wrapped in
			// InvalidOperationException with the original as inner exception.
			Exception error = this.Settings_FillDataTable_Error;
			this.Settings_FillDataTable_Error = null;
			if (error != null)
				throw new InvalidOperationException(error.Message, error);
		}

		/// <summary>
		/// Runs on the worker thread and reads only the Settings_FillDataTable_* fields and
		/// m_Settings. Columns are named after the source's column names, and values are copied by
		/// position, so each source row must expose at least as many values as there are names.
		/// </summary>
		public void FillDataTable_Threaded()
		{
			try
			{

				int columns_count = 0;
				foreach(string name in this.Settings_FillDataTable_Source.GetColumnNames())
				{
					this.Settings_FillDataTable_Table.Columns.Add(name);
					columns_count ++;
				}

				// Reading starts at LineNo plus first_line, so the leading lines counted by
				// first_line are skipped.
				foreach(ISourceRow srcrow in this.Settings_FillDataTable_Source.GetExactRows(this.Settings_FillDataTable_LineNo + m_Settings.first_line))
				{
					System.Data.DataRow tblrow = this.Settings_FillDataTable_Table.NewRow();
					for (int ic=0; ic<columns_count; ic++)
					{
						tblrow[ic] = srcrow.GetColumnValue(ic);
					}
					this.Settings_FillDataTable_Table.Rows.Add(tblrow);
					// With RowsPerBlock 100, the loop stops right after the 100th row is added.
					// With RowsPerBlock 0, the check passes after the first row, so only one row
					// is read.
					if (Settings_FillDataTable_cutBlock && this.Settings_FillDataTable_Table.Rows.Count >= this.RowsPerBlock)
						break;
				}
			}
			catch (Exception exception)
			{
				this.Settings_FillDataTable_Error = exception;
			}
			finally
			{
				// Cleared in finally so the waiting loop always ends, even when reading the source
				// throws; the exception is then rethrown to the waiting caller.
				this.Settings_FillDataTable_IsThreadWorking = false;
			}
		}

		/// <summary>
		/// Finds the status, Type and Name columns by their bound names and gives them titles and
		/// widths. It then titles each ValueForColumn{i} from settings column columnvaluesmap[i]:
		/// with map {0,3}, ValueForColumn1 takes the name of settings column 3. Clearing and
		/// re-adding keeps only these columns, in this order.
		/// </summary>
		private void GridStyleMap(Xceed.Grid.Collections.ColumnList cols)
		{
			Xceed.Grid.Column colStatus = cols[cols.IndexOf(this.ColStatus)];
			colStatus.Title = "Принято?";
			colStatus.Width = 60;
			this._SysColorWindow = this.grid.BackColor;

			Xceed.Grid.Column colItem = cols[cols.IndexOf("Type")];
			colItem.Title = "Тип";
			colItem.Width = 50;
			colItem.Visible = IsVisibleFieldType;

			Xceed.Grid.Column colName = cols[cols.IndexOf("Name")];
			colName.Title = "Имя/название";
			colName.Width = 200;
			colName.Visible = IsVisibleFieldName;

			System.Collections.ArrayList arcols = new System.Collections.ArrayList();
			
			for (int ic=0; ic<this.columnvaluesmap.Length; ic++)
			{
				Xceed.Grid.Column colItemd = cols[cols.IndexOf(string.Format("ValueForColumn{0}", ic))];
				ColumnFormatBase cfile = (ColumnFormatBase)m_Settings.columns[this.columnvaluesmap[ic]];
				colItemd.Title = cfile.Name;
				arcols.Add(colItemd);
			}

			cols.Clear();
			cols.Add(colStatus);			
			cols.Add(colItem);			
			cols.Add(colName);
			foreach(Xceed.Grid.Column c in arcols) cols.Add(c);
		}

		private void ModifyInputData(System.Data.DataTable intable)
		{
			for (int i=0; i<m_Settings.first_line; i++)
				intable.Rows.RemoveAt(0);
		}

		/// <summary>
		/// Returns a new ApprovedEnumerable over subj_list on each read; which items it yields is
		/// decided by that class.
		/// </summary>
		public System.Collections.IEnumerable ParsedSubjects
		{
			get
			{
				return new ApprovedEnumerable(this.subj_list);			
			}
		}
		
		public int ParsedSubjects_Count
		{
			get
			{
				int i=0;
				foreach (object o in this.subj_list)
				{
					if ((o as PreviewRowBase).status == PreviewRowBase.Status.isApproved)
						i++;
				}									
				return i;
			}
		}

		/// <summary>
		/// Counts every item whose status is anything other than isUndefined.
		/// </summary>
		public int ResolvedSubjects_Count
		{
			get
			{
				int i=0;
				foreach (object o in this.subj_list)
				{
					if ((o as PreviewRowBase).status != PreviewRowBase.Status.isUndefined)
						i++;
				}									

				return i;
			}
		}

		private string ValueByTitle(System.Data.DataRow row, string title)
		{
			int ii = row.Table.Columns.IndexOf(title);
			return ii >= 0 ? row[ii].ToString() : "";
		}

		private void btnApproveAll_Click(object sender, System.EventArgs e)
		{
			if (this.Settings_FillDataTable_IsThreadWorking)
				return;
			this.ApproveAll();
			this.GridUpdateStatuses();
			this.grid.Refresh();
		}

		/// <summary>
		/// Overwrites every status, including ones set by hand: a 5-row block with 3 parsable rows
		/// ends with 3 approved, 2 rejected, and returns 3. The editor and spinner are disabled
		/// during the loop.
		/// </summary>
		public int ApproveAll()
		{
			int ii = 0;
			int jj = 0;			
			this.CurrentSubject_Enabled=false;
			// Row index jj in srctable is also the index in subj_list, since ApplyParsers creates
			// one item per row in order.
			foreach (System.Data.DataRow row in this.srctable.Rows)
			{
				bool canbeparsed = this.CheckIfRowCanBeParsed(row);
				this.SelectedRow_UpdateStatus(jj, canbeparsed ? PreviewRowBase.Status.isApproved : PreviewRowBase.Status.isRejected);
				
				if (canbeparsed)
					ii++;
				jj++;
			}
			this.CurrentSubject_Enabled=true;
			return ii;
		}

		/// <summary>
		/// Pairs settings column i with table column i by position. Returns false as soon as a
		/// mandatory column is empty; otherwise returns true only if at least one column with
		/// parsers has a value. For example, a filled mandatory column plus an empty parser column
		/// gives false.
		/// </summary>
		protected virtual bool CheckIfRowCanBeParsed(System.Data.DataRow row)
		{
			int ii=0;
			bool nopatterns = true;
			foreach(ColumnFormatBase format in m_Settings.columns)
			{
				bool needfillcell = this.CheckValueRowEmpty(row, ii);
				if (format.IsMandatory && needfillcell)
					return false;
				if (format.Parsers.Count > 0 && !needfillcell)
					nopatterns = false;
				ii++;
			}
			return !nopatterns;
		}

		/// <summary>
		/// A cell counts as empty when it is DBNull or holds only whitespace.
		/// </summary>
		protected bool CheckValueRowEmpty(System.Data.DataRow row, int icol)
		{
			object value = row[icol];
			return (value == System.DBNull.Value || value.ToString().Trim() == "");
		}

		private void btnClearAll_Click(object sender, System.EventArgs e)
		{
			foreach (object o in this.subj_list)
				(o as PreviewRowBase).status = PreviewRowBase.Status.isUndefined;
			this.GridUpdateStatuses();
			this.grid.Refresh();
		}

		/// <summary>
		/// Out-of-range indexes are ignored. The IsSelected check ends the loop where a selection
		/// change sets the spinner, the spinner calls back here, and the row is already selected.
		/// </summary>
		private void btnSubjectSelect(int jj)
		{
			if (jj<this.subj_list.Count & jj>=0)
			{
				Xceed.Grid.DataRow currow = this.grid.DataRows[jj] as Xceed.Grid.DataRow;
				if (!currow.IsSelected)
				{
					this.grid.SelectedRows.Clear();
					currow.IsSelected = true;
					this.grid.CurrentRow = currow;
					currow.BringIntoView();
				}
			}
		}

		/// <summary>
		/// Spinner value 205 with Minimum 202 selects grid row 3.
		/// </summary>
		private void thisUD_ValueChanged(object sender, System.EventArgs e)
		{
			int ii = (int)(this.txtRowNumber.Value - this.txtRowNumber.Minimum);
			this.btnSubjectSelect(ii);
		}

		private void btnApprove_Click(object sender, System.EventArgs e)
		{
			// The editor's data is saved into the current item before the status is set.
			Approve();
			this.GridUpdateStatus(PreviewRowBase.Status.isApproved);
		}

		private void btnReject_Click(object sender, System.EventArgs e)
		{
			this.GridUpdateStatus(PreviewRowBase.Status.isRejected);
		}

		/// <summary>
		/// The status is applied to every selected row, but the selection moves on only when at
		/// most one row is selected.
		/// </summary>
		private void GridUpdateStatus(PreviewRowBase.Status status)
		{			
			foreach (Xceed.Grid.DataRow drow in this.grid.SelectedRows)
			{				
				this.SelectedRow_UpdateStatus(drow.Index, status);
				drow.Invalidate();
			}
			if (this.grid.SelectedRows.Count <= 1)
			{
				this.SelectedRow_Status_UpdateNext();
			}
		}

		/// <summary>
		/// Selects the row after the highest selected index; with nothing selected, ii stays -1 and
		/// row 0 is selected; past the last row, nothing changes.
		/// </summary>
		private void SelectedRow_Status_UpdateNext()
		{
			int ii=-1;
			foreach (Xceed.Grid.DataRow drow in this.grid.SelectedRows)
			{
				if (ii < drow.Index)
					ii = drow.Index;
			}
			this.btnSubjectSelect(ii+1);
		}

		private void GridUpdateStatuses()
		{
			for (int ii=0; ii<this.subj_list.Count; ii++)
			{
				this.GridUpdateStatusAt(ii);
			}
		}

		private void GridUpdateStatusAt(int index)
		{
			(this.grid.DataRows[index] as Xceed.Grid.CellRow).Cells[this.ColStatus].ForeColor = (this.subj_list[index] as PreviewRowBase).StatusForeColor;
			(this.grid.DataRows[index] as Xceed.Grid.CellRow).Cells[this.ColStatus].BackColor = (this.subj_list[index] as PreviewRowBase).StatusBackColor(this._SysColorWindow);
		}

		/// <summary>
		/// ivalueIndex is -1 when the source has no column with that name; it is passed to
		/// CreatePreviewRow either way.
		/// </summary>
		private void ApplyParsers(int LineNo)
		{
			int ivalueIndex = this.srctable.Columns.IndexOf("ВидКонтрагента");

			System.Collections.ArrayList valueindexlist = new System.Collections.ArrayList();
			int ifmt =0;
			foreach(ColumnFormatBase format in m_Settings.columns)
			{
				if (format.Parsers.Count > 0)
					valueindexlist.Add(ifmt);
				ifmt ++;
			}

			this.columnvaluesmap = (int[])valueindexlist.ToArray(typeof(int));

			this.subj_list = new System.Collections.ArrayList();			
			int jj =0;
			object[] arGroups = GetAllListGroups();
			foreach (System.Data.DataRow row in this.srctable.Rows)
			{
				// The note stays empty when OptDoNotNoteImportSource is checked or
				// OptWriteAbsolutePathForFile is unchecked; otherwise the source builds it with
				// the current time and line number jj + LineNo.
				string note = m_Settings.options.OptDoNotNoteImportSource.Checked || m_Settings.options.OptWriteAbsolutePathForFile.Checked == false ? "" : m_Source.PrepareImportNote(Step_ParseRowsBase.m_TimeProvider.Now, m_Settings, jj + LineNo);
				PreviewRowBase item = this.CreatePreviewRow(m_Settings, row, this.columnvaluesmap, ivalueIndex, note, arGroups);
				if (this.StepAssembly!= null && this.StepAssembly.Home != null )
                {
					// When the host has a Home, each new item is passed to it before being added
					// to the list.
					this.StepAssembly.Home.PreviewRow(item);
				}
				this.subj_list.Add(item);
				jj ++;
			}
		}

		/// <summary>
		/// Subclass hook that builds each preview item; the base returns null.
		/// </summary>
		protected virtual PreviewRowBase CreatePreviewRow(SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups)
		{
			return null;
		}

		protected virtual object[] GetAllListGroups()
		{
			return null;
		}

		/// <summary>
		/// Subclass hook run before parsing; the base does nothing.
		/// </summary>
		protected virtual void FixParsers()
		{

		}

		/// <summary>
		/// Any selection other than exactly one row disables the editor and spinner. One row syncs
		/// the spinner and loads that item's editor.
		/// </summary>
		private void grid_SelectedRowsChanged(object sender, System.EventArgs e)
		{
			if (this.grid.SelectedRows.Count != 1)
			{
				this.CurrentSubject_Enabled=false;
				return;
			}
			int jcurSel = (this.grid.SelectedRows[0] as Xceed.Grid.DataRow).Index;
			this.txtRowNumber.Value = (jcurSel + this.txtRowNumber.Minimum);
			this.CurrentSubject_Enabled=true;
			
			PreviewRowBase previewRow = (PreviewRowBase)this.subj_list[jcurSel];
			this.LoadNewPanelItem(previewRow);
		}

		PreviewRowBase OldItem;
		PreviewRowBase CurrentItem;

		/// <summary>
		/// The previous editor saves into the previous item before a new editor is chosen by the
		/// new item's type, so edits survive moving between rows.
		/// </summary>
		private void LoadNewPanelItem(PreviewRowBase previewRow)
		{
			this.OldItem = this.CurrentItem;
			this.CurrentItem = previewRow;

			if (this.ucontrol != null && this.OldItem != null)
			{
				this.ucontrol.DataSave(this.OldItem.Item);
			}
			System.Type type = this.CurrentItem == null ? null : this.CurrentItem.type;
			ucontrol = GetPanelItem(type);
			this.LoadPanelItem();
			if (ucontrol != null)
			{
				this.ucontrol.DataLoad(previewRow.Item);
			}
		}

		private void Approve()
		{
			if (this.grid.SelectedRows.Count == 1)
				this.ApproveGrid();
		}

		/// <summary>
		/// Writes the editor's chosen type and data back to the current item and redraws the row.
		/// </summary>
		private void ApproveGrid()
		{
			var selectedGridRow = (Xceed.Grid.DataRow)this.grid.SelectedRows[0];
			if (this.CurrentItem != null && this.ucontrol != null)
			{
				this.CurrentItem.type = this.ucontrol.CurrentType;
				ucontrol.DataSave(this.CurrentItem.Item);
			}
			selectedGridRow.Invalidate();
		}

		private bool CurrentSubject_Enabled
		{
			set
			{
				if (ucontrol!=null)
					ucontrol.Enabled = value;
				this.txtRowNumber.Enabled = value;
			}
		}

		/// <summary>
		/// Ctrl+C copies the cell's value as text; the true argument keeps it on the clipboard
		/// after the application exits.
		/// </summary>
		private void Cell_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.Control && e.KeyCode==System.Windows.Forms.Keys.C) 
			{                
				System.Windows.Forms.Clipboard.SetDataObject(((sender as Cell).Value).ToString(), true);
			}
		}

		/// <summary>
		/// The status goes to the item first, then GridUpdateStatusAt recolours the matching grid
		/// row.
		/// </summary>
		private void SelectedRow_UpdateStatus(int izrow, PreviewRowBase.Status status)
		{
			(this.subj_list[izrow] as PreviewRowBase).status = status;
			GridUpdateStatusAt(izrow);
		}

		/// <summary>
		/// After DoOkAll, moves the host to its next step when pnl's parent implements
		/// IStepAssembly.
		/// </summary>
		private void btnOkAll_Click(object sender, System.EventArgs e)
		{
			if (this.Settings_FillDataTable_IsThreadWorking)
				return;
			this.DoOkAll();			
			if (typeof(IStepAssembly).IsAssignableFrom(this.pnl.Parent.GetType()))	
			{
				(this.pnl.Parent as IStepAssembly).ClickNextStep();
			}
		}

		/// <summary>
		/// Reads every row from saved_line to the end without the block limit, reparses with LineNo
		/// 0, rebinds the grid and approves each parsable row. The spinner switches to relative
		/// numbers 1 to Count, and the host's ParsingStarted is cleared.
		/// </summary>
		public void DoOkAll()
		{
			this.srctable = new System.Data.DataTable();
			this.FillDataTableWithRest(m_Source, this.srctable, m_Settings.saved_line);

			// (очистить) заново обработать порцию, начиная с came
			this.ApplyParsers(0);

			// и заново заполнить грид
			this.grid.BeginInit();
			ReloadGrid();
			this.grid.DataSource = this.subj_list;
			this.GridStyleMap(this.grid.Columns);
			foreach (Cell cell in (this.grid.DataRowTemplate as Xceed.Grid.CellRow).Cells)
			{					
				cell.KeyDown +=new System.Windows.Forms.KeyEventHandler(this.Cell_KeyDown);
			}
			this.grid.EndInit();

			this.txtRowNumber.Minimum = 1;
			this.txtRowNumber.Maximum = this.subj_list.Count;
			this.txtRowNumber.Value = this.txtRowNumber.Minimum;

			// ApproveAll recolours each row as it sets its status, so no separate
			// GridUpdateStatuses call is needed.
			this.ApproveAll();
			this.grid.Refresh();

			if (typeof(IStepAssembly).IsAssignableFrom(this.pnl.Parent.GetType()))	
			{
				(this.pnl.Parent as IStepAssembly).ParsingStarted =false;
			}
		}

		/// <summary>
		/// State shared between the UI thread and the block reader. The worker clears the busy flag
		/// in its finally block, and the UI polling loop and the button guards read it.
		/// </summary>
		private bool Settings_FillDataTable_IsThreadWorking = false;
		private ISource Settings_FillDataTable_Source ;
		private System.Data.DataTable Settings_FillDataTable_Table;
		private int Settings_FillDataTable_LineNo;
		private bool Settings_FillDataTable_cutBlock;
		private Exception Settings_FillDataTable_Error;

		/// <summary>
		/// Measures the drawn width of the block number and places lblsrc2 4 pixels to its right.
		/// With lblsrc at X 139 and a text width of 20, lblsrc2 moves to X 163.
		/// </summary>
		private void lblsrc_TextChanged(object sender, System.EventArgs e)
		{
			System.Drawing.Graphics g = this.lblsrc.CreateGraphics();
			System.Drawing.StringFormat strformat = new System.Drawing.StringFormat();
			System.Drawing.CharacterRange[] characterss = new System.Drawing.CharacterRange[] { new System.Drawing.CharacterRange(0, this.lblsrc.Text.Length) };
			strformat.SetMeasurableCharacterRanges(characterss);
			System.Drawing.RectangleF layoutRect = new System.Drawing.RectangleF(new System.Drawing.PointF(0.0f, 0.0f), g.MeasureString(this.lblsrc.Text, this.lblsrc.Font));
			int wid = (int)g.MeasureCharacterRanges(this.lblsrc.Text, this.lblsrc.Font, layoutRect, strformat)[0].GetBounds(g).Width;
			this.lblsrc2.Location = new System.Drawing.Point(lblsrc.Location.X + wid +4 , lblsrc2.Location.Y);
		}
	}
}
