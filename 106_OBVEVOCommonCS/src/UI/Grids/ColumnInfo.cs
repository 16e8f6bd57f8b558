/*
 * Describes grid columns and grouping choices, plus two grid helpers: a dialog for entering a
 * settings name and a row search. ColumnInfo constructors each fill a different subset of fields
 * and leave the rest at their defaults; GridHelper.FillGridSettings turns these records into
 * column settings. FormChangeName re-runs its checks on every edit and enables OK from the
 * validation result. QuickSearchHelper repaints every data row in the normal colour, highlights
 * rows with a matching cell and makes the first match current.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Collections;

namespace OBVEVO.Common.CS.UI.Grids
{

	/// <summary>
	/// Вся информация о столбце гридконтрола
	/// </summary>
	public class ColumnInfo
    {
        /// <summary>
        /// Field name of the bound data; FillGridSettings uses it both to create the column
        /// settings and to look them up again.
        /// </summary>
        public string FieldName;
        public string Title;
        public int Width;
        public bool ReadOnly;
        public bool Visible;

        public SortDirection SortDir;
        public GridColumnTypes ColumnType;
        
        /// <summary>
        /// Stays -1 unless a sort index is passed, which is the same value the Make* column helpers
        /// use for an unsorted column.
        /// </summary>
        public int SortIndex=-1;
        public int DefaultVisibleIndex=-1;

        public ColumnInfo(string fieldName, string title = "", int width = 100, bool readOnly = true, bool visible = false)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
        }
        public ColumnInfo(int defvisind, string fieldName, string title, int width, bool readOnly, bool visible)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
            this.DefaultVisibleIndex = defvisind;
        }
        
        /// <summary>
        /// A call with exactly these six arguments binds here, not to the optional-parameter
        /// overload below, because C# prefers a candidate that needs no defaults; SortIndex then
        /// stays -1 instead of becoming 0.
        /// </summary>
        public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes type)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
            this.ColumnType = type;
        }
        public ColumnInfo(int defvisind, string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes type)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
            this.ColumnType = type;
            this.DefaultVisibleIndex = defvisind;
        }
        /// <summary>
        /// sortindex defaults to 0, so passing a sort direction without an index gives SortIndex 0
        /// rather than -1.
        /// </summary>
        public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible, Xceed.Grid.SortDirection sortdir, int sortindex = 0)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
            this.SortDir = sortdir;
            this.SortIndex = sortindex;
        }
        public ColumnInfo(int defvisind, string fieldName, string title, int width, bool readOnly, bool visible, Xceed.Grid.SortDirection sortdir, int sortindex)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
            this.SortDir = sortdir;
            this.SortIndex = sortindex;
            this.DefaultVisibleIndex = defvisind;
        }
        public ColumnInfo(string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes type = default(GridColumnTypes), Xceed.Grid.SortDirection sortdir = default(Xceed.Grid.SortDirection), int sortindex = 0)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
            this.ColumnType = type;
            this.SortDir = sortdir;
            this.SortIndex = sortindex;
        }
        public ColumnInfo(int defvisind, string fieldName, string title, int width, bool readOnly, bool visible, GridColumnTypes type, Xceed.Grid.SortDirection sortdir, int sortindex)
        {
            this.FieldName = fieldName;
            this.Title = title;
            this.Width = width;
            this.Visible = visible;
            this.ReadOnly = readOnly;
            this.ColumnType = type;
            this.SortDir = sortdir;
            this.SortIndex = sortindex;
            this.DefaultVisibleIndex = defvisind;
        }
        /// <summary>
        /// Returns Title, so anywhere the object is turned into text, such as in a list control, it
        /// shows its title.
        /// </summary>
        public override string ToString()
        {
            return Title;
        }
    }

	//! inform for grouping
	public class GroupingInfo
	{
        public string Name;
        public string Column;
		/// <summary>
		/// The parameterless instance stands for no grouping: a fixed display name and an empty
		/// column.
		/// </summary>
		public GroupingInfo()
		{
			this.Name = "Без группировки";
			this.Column = String.Empty;
		}
		
		public GroupingInfo(string name, string column )
		{
			this.Name = name;
			this.Column = column;
		}
	}

	public class FormChangeName : System.Windows.Forms.Form
	{
		//! Валидация
		private ValidationContext validationContext;
		/// <summary>
		/// Names the new name must not equal; each element is read as a string and compared by
		/// exact, case-sensitive equality.
		/// </summary>
		private System.Collections.IList ExistingNames;
		
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Button buttonOK;
		private System.ComponentModel.Container components = null;
		
		/// <summary>
		/// validationContext and ExistingNames must be set before txtName.Text, because assigning
		/// the text can raise TextChanged, whose handler validates using both.
		/// </summary>
		public FormChangeName( string name , System.Collections.IList existingnames )
		{
			//Initial
			InitializeComponent();
			
			//Валидация
			validationContext = new ValidationContext();
			validationContext.Initialize();
			ExistingNames = existingnames;
			txtName.Text = name;
			// Validates again so the OK button reflects the initial name even when no TextChanged
			// event was raised.
			Validate();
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

		private void InitializeComponent()
		{
			this.txtName = new System.Windows.Forms.TextBox();
			this.buttonOK = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// txtName
			// 
			this.txtName.Location = new System.Drawing.Point(10, 20);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(238, 20);
			this.txtName.TabIndex = 0;
			this.txtName.Text = "";
			this.txtName.TextChanged += new System.EventHandler(this.txtName_TextChanged);
			// 
			// buttonOK
			// 
			this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonOK.Location = new System.Drawing.Point(256, 18);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.Size = new System.Drawing.Size(80, 24);
			this.buttonOK.TabIndex = 1;
			this.buttonOK.Text = "ОК";
			// 
			// FormChangeName
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(346, 64);
			this.Controls.Add(this.buttonOK);
			this.Controls.Add(this.txtName);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "FormChangeName";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Название";
			this.ResumeLayout(false);

		}

		private void txtName_TextChanged(object sender, System.EventArgs e)
		{
			Validate();
		}

		/// <summary>
		/// Runs on construction and on every edit; OK is enabled exactly when the context's
		/// Validated is true after the three checks.
		/// </summary>
		private void Validate()
		{
			// validation
			validationContext.StartValidation();
			
			// The condition is true when the trimmed text equals an existing name: with "Main"
			// existing, typing " Main " trips it.
			validationContext.ValidateIf(txtName, CheckExistingName(txtName.Text.Trim()), "Название настроек таблицы не должно совпадать с уже существующими названиями.");
			validationContext.ValidateIf(txtName, !(txtName.Text.IndexOf("'") == -1), "Название настроек таблицы не должно содержать символ '.");
			validationContext.ValidateRequired(txtName);
			
			// check validation status
			buttonOK.Enabled = validationContext.Validated;
		}
		
		/// <summary>
		/// Returns true on the first exact match; an empty list gives false, and a null list makes
		/// the foreach throw.
		/// </summary>
		private bool CheckExistingName( string name )
		{
			foreach ( string existingName in ExistingNames )
			{
				if ( name == existingName )
				{
					return true;
				}
			}
			
			return false;
		}

		//! Имя настроек
		public string SettingsName
		{
			get
			{
				return txtName.Text.Trim();
			}
		}
	}
	/// <summary>
	/// Содержит некоторые методы для работы с Xceed.Grid.GridControl.
	/// </summary>
	public class QuickSearchHelper
	{

		public QuickSearchHelper()
		{
		}

		private static void ClearAndRestoreBackColor( GridControl grid , Color color )
		{
			foreach ( DataRow row in grid.DataRows )
			{
				row.BackColor = color;
			}
		}

		/// <summary>
		/// Быстрый поиск по гриду.
		/// </summary>
		public static void QuickSearch( GridControl grid , string text , Color BackColorNormal , Color BackColorHighlight )
		{
			ClearAndRestoreBackColor( grid , BackColorNormal );

			// An empty text stops after the reset and leaves the current row and selection as they
			// were.
			if ( text != string.Empty )
			{
				ArrayList foundRows = new ArrayList();

				foreach ( DataRow row in grid.DataRows )
				{
					foreach ( Xceed.Grid.Cell cell in row.Cells )
					{
						// Matching is case-insensitive on the displayed text, not the raw value:
						// "ab" finds a cell shown as "xABy" because both sides are upper-cased.
						// Cells with a null Value are skipped.
						if ( cell.Value != null &&
							cell.GetTextToPaint().ToUpper().IndexOf( text.ToUpper() ) != -1 )
						{
							row.BackColor = BackColorHighlight;
							// A row is added once per matching cell, so it can appear several
							// times; only the first entry is used.
							foundRows.Add( row );
						}
					}
				}
				
				GoToFirstFound( grid , foundRows );
			}
		}

		/// <summary>
		/// With no matches nothing moves; otherwise the first match becomes current, is made the
		/// only selected row and is scrolled to the top.
		/// </summary>
		private static void GoToFirstFound( GridControl grid , ArrayList rows )
		{
			if ( rows.Count > 0 )
			{
				grid.CurrentRow = (Xceed.Grid.Row)rows[ 0 ];
				grid.SelectedRows.Clear();
				grid.SelectedRows.Add( grid.CurrentRow );
				grid.FirstVisibleRow = grid.CurrentRow;
			}
		}
	}
}
