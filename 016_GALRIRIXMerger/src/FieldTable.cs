/*
 * Shows a grid of one conflicting object's fields, one row per filtered field, with columns for
 * the name, new value, old value, an arrow and the value to keep. SetData only stores the values,
 * settings and decision; UpdateGrid must follow it to apply the filters and rebuild the columns,
 * arrows, click handlers, widths, colours and fonts. Cell clicks and the two links change
 * FieldValues.Merged in place and then redo colours and fonts. Changes in grid width are spread
 * evenly over the visible value columns.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Collections;

namespace GALRIRIX.Merger
{
	[DesignerCategory("UserControl")]
	public class FieldTable : UserControl
	{

		#region private static fields

		private static System.Drawing.Font boldFont = FieldTable.CreateFontByFontStyle(System.Drawing.FontStyle.Bold);
		private static System.Drawing.Font italicFont = FieldTable.CreateFontByFontStyle(System.Drawing.FontStyle.Italic);
		private static System.Drawing.Font regularFont = FieldTable.CreateFontByFontStyle(System.Drawing.FontStyle.Regular);
 
		#endregion

		#region protected fields
		
		protected Container components;
		public GridControl grid;
		protected DataRow dataRowTemplate;
		protected VisualGridElementStyle dataRowStyle;
		protected ColumnManagerRow columnManagerRow;
		protected LinkLabel linkEdit;
		protected LinkLabel linkDefaultMerge;		
		protected ConflictDecision m_Decision;
		protected IViewFieldsSettings m_Settings;

		public ObjectValuesWithFilteredFields m_Fields;
		
		/// <summary>
		/// Grid width as last seen by grid_SizeChanged; the next resize is measured against it.
		/// </summary>
		protected int CurrTableWidth;
		#endregion
		
		#region constants

		// старое, новое, объединить
		private const string colOldName="Old";
		/// <summary>
		/// These keys must match the FieldValues member names, because cells are looked up by them
		/// after binding.
		/// </summary>
		private const string colNewName="New";
		private const string colMergedName="Merged";
		private const string colPointerName="pointer";
		public const string colOldTitle = "Старое значение";
		public const string colNewTitle = "Новое значение";
		public const string colMergedTitle = "Оставить значение";

		#endregion
		
		#region public properties
		
		public bool ShowNewColumn
		{
			get{ return m_Settings.ShowNewColumn; }
		}
		
		#endregion

		#region utility static methods
		protected static System.Drawing.Font CreateFontByFontStyle( System.Drawing.FontStyle style )
		{
			return new System.Drawing.Font("Microsoft Sans Serif", 8.25F, style, 
				System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
		}
		#endregion

		#region constructors

		public FieldTable()
		{
			Xceed.Grid.Licenser.LicenseKey = "<XCEED_GRID_LICENSE_KEY>";
			InitializeComponent();
			CurrTableWidth = grid.Size.Width;
		}

		#endregion

		#region public methods

		public virtual void SetData( ObjectValuesWithFilteredFields fields, IViewFieldsSettings settings, ConflictDecision decision )
		{
			// Nothing is redrawn here; callers follow this with UpdateGrid.
			m_Settings = settings;
			m_Fields = fields;
			m_Decision = decision;
		}
		
		#endregion
		
		#region implementation of protected methods
		#region utility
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
			this.grid = new Xceed.Grid.GridControl();
			this.dataRowTemplate = new Xceed.Grid.DataRow();
			this.dataRowStyle = new Xceed.Grid.VisualGridElementStyle();
			this.columnManagerRow = new Xceed.Grid.ColumnManagerRow();
			this.linkEdit = new System.Windows.Forms.LinkLabel();
			this.linkDefaultMerge = new System.Windows.Forms.LinkLabel();
			((System.ComponentModel.ISupportInitialize)(this.grid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).BeginInit();
			this.SuspendLayout();
			// 
			// grid
			// 
			this.grid.AllowCellNavigation = true;
			this.grid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.grid.CanSelect = false;
			this.grid.Cursor = System.Windows.Forms.Cursors.Hand;
			this.grid.DataRowTemplate = this.dataRowTemplate;
			this.grid.DataRowTemplateStyles.Add(this.dataRowStyle);
			this.grid.FixedHeaderRows.Add(this.columnManagerRow);
			this.grid.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.grid.GridLineColor = System.Drawing.SystemColors.ControlText;
			this.grid.HideSelection = true;
			this.grid.Location = new System.Drawing.Point(0, 0);
			this.grid.Name = "grid";
			this.grid.ReadOnly = false;
			this.grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.grid.ShowFocusRectangle = true;
			this.grid.Size = new System.Drawing.Size(272, 120);
			this.grid.TabIndex = 17;
			this.grid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
			this.grid.SizeChanged += new System.EventHandler(this.grid_SizeChanged);
			// 
			// dataRowTemplate
			// 
			this.dataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.Shrink;
			// 
			// linkEdit
			// 
			this.linkEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.linkEdit.AutoSize = true;
			this.linkEdit.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkEdit.Location = new System.Drawing.Point(176, 128);
			this.linkEdit.Name = "linkEdit";
			this.linkEdit.Size = new System.Drawing.Size(91, 16);
			this.linkEdit.TabIndex = 18;
			this.linkEdit.TabStop = true;
			this.linkEdit.Text = "Редактировать…";
			this.linkEdit.TextAlign = System.Drawing.ContentAlignment.TopRight;
			this.linkEdit.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkEdit_LinkClicked);
			// 
			// linkDefaultMerge
			// 
			this.linkDefaultMerge.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.linkDefaultMerge.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkDefaultMerge.Location = new System.Drawing.Point(8, 128);
			this.linkDefaultMerge.Name = "linkDefaultMerge";
			this.linkDefaultMerge.Size = new System.Drawing.Size(160, 16);
			this.linkDefaultMerge.TabIndex = 19;
			this.linkDefaultMerge.TabStop = true;
			this.linkDefaultMerge.Text = "Заполнить всё по умолчанию";
			this.linkDefaultMerge.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkDefaultMerge_LinkClicked);
			// 
			// FieldTable
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(272, 152);
			this.Controls.Add(this.linkDefaultMerge);
			this.Controls.Add(this.linkEdit);
			this.Controls.Add(this.grid);
			this.Name = "FieldTable";
			this.Size = new System.Drawing.Size(272, 152);
			((System.ComponentModel.ISupportInitialize)(this.grid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).EndInit();
			this.ResumeLayout(false);

		}
		#region SetFontsForRow
		protected void SetFontsForRow( int iRow)
		{
			DataRow row = (DataRow)grid.DataRows[iRow];
			System.Drawing.Font f = regularFont;
			row.Cells[colNewName].Font = f;
			row.Cells[colOldName].Font = f;
			// Only Merge mode highlights; in the other modes old and new stay regular and the
			// merged cell's font is not touched.
			if( m_Decision == ConflictDecision.Merge )
			{
				FieldValues fieldValues = (FieldValues)m_Fields.Fields[row.Index];
				// Key fields that may not be edited are shown in italics in all three value
				// columns.
				if( fieldValues.IsKeyField() && !m_Settings.EditKeyFields )
				{
					row.Cells[colMergedName].Font = italicFont;
					row.Cells[colNewName].Font = italicFont;
					row.Cells[colOldName].Font = italicFont;
				}
				else
				{
					// Bold marks the side the kept value came from. Example: Old "A", New "B",
					// Merged "B" makes only New bold; when old equals new, neither side is bold.
					if( fieldValues.Old != fieldValues.New) 
					{
						if( fieldValues.Merged == fieldValues.Old )
						{
							// выбрано старое значение
							row.Cells[colOldName].Font = boldFont;
						}
						if( fieldValues.Merged == fieldValues.New )
						{
							// выбрано новое значение
							row.Cells[colNewName].Font = boldFont;
						}
					}
				} 
			}
		}
		#endregion


		protected void ResolveValues( FieldValues row)
		{
			new GALRIRIX.Merger.ValueResolver(row).ShowDialog(this);
		}

		public void UpdateGrid()
		{
			// The filters are copied before DataSource is reassigned, so the rebinding sees them.
			m_Fields.m_ShowOldEmpty = m_Settings.ShowInfill;
			m_Fields.m_ShowNewEmpty = m_Settings.ShowAbsent;
			m_Fields.m_ShowBothEmpty = m_Settings.ShowEmpty;
			m_Fields.m_ShowBothEqual = m_Settings.ShowEqual;
			// Clearing and unbinding first drops the old columns, rows and pointer column, so each
			// call rebuilds everything from scratch.
			grid.GroupTemplates.Clear();
			grid.Columns.Clear();
			grid.DataRows.Clear();
			grid.DataSource = null;
			grid.DataSource = m_Fields.Fields;
			// The pointer column must exist before titles and visibility are set, and widths and
			// colours need the final column set.
			InitPointerColumn();
			SetTitlesAndVisibles();
			SetEventHandlersForCells();
			// перерисовать
			grid.Refresh();			
			AdjustColumnWidths();
			SetColorAndFontForGrid();
		}

		private void SetTitlesAndVisibles()
		{
			// адаптация под режим
			foreach( Column column in grid.Columns )
			{
				// Sets the display order 0 to 4 and hides any column not named here. The pointer
				// and merged columns show only in Merge mode.
				switch( column.FieldName )
				{
					case "Name":
						column.VisibleIndex = 0;
						column.Title = "Поле";
						break;
					case "New":
						column.VisibleIndex = 1;
						column.Visible = ShowNewColumn;
						column.Title = colNewTitle;						
						break;
					case "Old":
						column.Title = colOldTitle;
						column.VisibleIndex = 2;
						break;
					case colPointerName:
						column.VisibleIndex = 3;
						column.Visible = (m_Decision == ConflictDecision.Merge);
						break;
					case colMergedName:
						column.VisibleIndex = 4;
						column.Visible = (m_Decision == ConflictDecision.Merge);
						column.Title = ( m_Decision == ConflictDecision.Add ) ? "Новый объект" : colMergedTitle;
						break;
					default:
						column.Visible = false;
						break;
				}
			}
		}
		
		protected void InitPointerColumn()
		{
			// установить значения pointer
			string arrow = '→'.ToString();
			if( grid.Columns[colPointerName] == null )
			{
				grid.Columns.Add( new Column( colPointerName));
			}
			// Grid rows and Fields entries are assumed to correspond by index and count.
			for( int i=0; i < m_Fields.Fields.Count; i++)
			{
				DataRow r = (DataRow)grid.DataRows[ i];
				Cell cell = r.Cells[colPointerName];
				cell.Font = new System.Drawing.Font("Times New Roman", 8.25f);
				FieldValues fv = (FieldValues)m_Fields.Fields[i];
				// An arrow appears unless both old and new are empty strings.
				cell.Value = ( fv.Old == "" && fv.New == "" ) ? "" : arrow ;

				r.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center;
			}
			grid.Columns[colPointerName].Title = "";						

		}

		protected virtual void AdjustColumnWidths()
		{
			Column colPointer = grid.Columns[ colPointerName];
			colPointer.Width = 20;
			Column colName = grid.Columns["Name"];
			colName.Width = colName.GetFittedWidth();

			ArrayList cols = GetVisibleNoPredefinedColumns();

			// The width left after the name column, a visible pointer column, the row selector and
			// 23 more pixels is split evenly. Example: grid 400, name 80, pointer 20, selector 17
			// leaves 260, so two value columns get 130 each. A share that is not positive leaves
			// the widths unchanged.
			int width = ( grid.Width - colName.Width - ( colPointer.Visible ? colPointer.Width : 0 ) - grid.RowSelectorPane.Width - 23 ) / cols.Count;
			if( width > 0 )
			{
				foreach( Column col in cols )
				{
					col.Width = width;
				}
			}
		}

		protected virtual void SetEventHandlersForCells()
		{
			// Only Merge mode reacts to cell clicks; handlers are attached again to the new rows
			// on every rebuild.
			if( m_Decision == ConflictDecision.Merge)
			{
				foreach( DataRow row in grid.DataRows )
				{
					foreach( Cell cell in row.Cells )
					{
						cell.Click += new System.EventHandler(CellDoubleClick);
					}
				}
			}
		}

		public void SetColorAndFontForGrid()
		{
			IFieldsColorer fieldColorer = ColorMode();
			// установить и цвета и шрифт
			for( int i=0; i < m_Fields.Fields.Count; i++)
			{
				DataRow r = (DataRow)grid.DataRows[ i];
				FieldValues fv = (FieldValues)m_Fields.Fields[i];				
				r.Cells["Name"].BackColor = fieldColorer.NameColor( fv );
				r.Cells[colOldName].ForeColor = fieldColorer.OldColor( fv );
				r.Cells[colNewName].ForeColor = fieldColorer.NewColor( fv );
				r.Cells[colPointerName].ForeColor = fieldColorer.PointerColor( fv );
				r.Cells[colMergedName].ForeColor = fieldColorer.MergedColor( fv );
			}
			// установить шрифты для всех строк
			for( int  i = 0; i < grid.DataRows.Count; i++)
			{
				SetFontsForRow( i);
			}
		}
		#region ColorService
		protected virtual IFieldsColorer ColorMode()
		{
			IFieldsColorer fieldColorer;
			// Merge with key-field editing allowed uses MergeTableRowColorer, Merge without it
			// uses ColorForKeyFieldsWithoutEdit, and Add and every other decision each get their
			// own colourer.
			if( m_Decision == ConflictDecision.Merge)
			{
				if( m_Settings.EditKeyFields ) fieldColorer = new MergeTableRowColorer();
				else fieldColorer = new ColorForKeyFieldsWithoutEdit();
			}
			else if( m_Decision == ConflictDecision.Add )
				fieldColorer = new AddPathResultColorer();
			else
				fieldColorer = new IgnorePathResultColorer();

			return fieldColorer;
		}
		#endregion

		#endregion

		#endregion

		#region Eventhandlers


		protected virtual void CellDoubleClick(object sender, System.EventArgs e)
		{
			// Acts on the grid's current cell rather than the sender, and takes the column key
			// from the cell's AccessibleName.
			Cell cell = grid.CurrentCell;
			DataRow row = cell.ParentRow as DataRow;
			FieldValues fv = (FieldValues)m_Fields.Fields[row.Index];
			string hs = cell.AccessibleName;
			// если ключевое поле, нужно выбирать
			if( fv.IsKeyField() && !m_Settings.EditKeyFields && m_Decision != ConflictDecision.Add )
			{
				switch( hs )
				{ 
					case colMergedName: ResolveValues( fv ); break;
				}
			}
			else
			{
				// Clicking old or new copies that value into Merged, and clicking merged opens the
				// resolver; the name and pointer cells do nothing.
				switch( hs )
				{ 
					case colMergedName: ResolveValues( fv ); break;
					case colNewName: fv.Merged = fv.New; break;
					case colOldName: fv.Merged = fv.Old; break;
				}
			}
			// перерисовать
			grid.Refresh();
			SetColorAndFontForGrid();
		}

		protected virtual void linkDefaultMerge_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			m_Fields.DefaultMerge();
			UpdateGrid();
		}

		protected virtual void linkEdit_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// Without a current cell this does nothing; otherwise it opens the resolver for that
			// row whatever the column or decision.
			if( grid.CurrentCell == null ) return;
			DataRow row = (DataRow)grid.CurrentCell.ParentRow;
			FieldValues fv = (FieldValues)m_Fields.Fields[row.Index];
			ResolveValues( fv);			
			grid.Refresh();
			SetColorAndFontForGrid();
		}

		#endregion
		
		private void AddVisibleColumns( string columnName, ArrayList list)
		{
			Column column = grid.Columns[ columnName];
			if( column != null && column.Visible )list.Add( column );
		}

		private ArrayList GetVisibleNoPredefinedColumns()
		{
			ArrayList res = new ArrayList();
			AddVisibleColumns( colOldName, res);
			AddVisibleColumns( colNewName, res);
			AddVisibleColumns( colMergedName, res);
			return res;
		}


		protected virtual void grid_SizeChanged(object sender, System.EventArgs e)
		{
			int width = grid.Width;
			int delta = width - this.CurrTableWidth;
			ArrayList cols = GetVisibleNoPredefinedColumns();
			if( cols.Count != 0 )
			{
				// Integer division drops the remainder. Example: growing from 300 to 307 with
				// three value columns adds 2 to each. A column whose width would go negative is
				// skipped.
				int d = delta / cols.Count;
				foreach( Column col in cols)
				{
					int colwidth = col.Width + d;
					if( colwidth >= 0 && col.Visible ) col.Width = colwidth;
				}
			}
			this.CurrTableWidth = width;
		}
	}
}
