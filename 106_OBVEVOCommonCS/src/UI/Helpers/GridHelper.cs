/*
 * Turns GridSettings into a configured Xceed GridControl and edits those settings. The Make*
 * methods register one ColumnSettings per field with format, alignment and sort defaults, and
 * FillGridSettings drives them from ColumnInfo lists. SetUpGrid rebuilds the grid's columns from
 * the settings, binds the data and drops columns without settings; RefreshView then applies
 * visibility, sorting, group templates and group-title formatting in that order. The
 * *GroupGridInfo methods change only GroupIndex, sort and visibility on the settings, which reach
 * the grid through a later SetGroupedGrid or RefreshView.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Collections;
using System.Collections;
using OBVEVO.Common.CS.USettings;
using OBVEVO.Common.CS.UI.Grids;
using log4net;

namespace OBVEVO.Common.CS.UI.Helpers
{
	public sealed class GridHelper
	{
		private static ILog log = LogManager.GetLogger( typeof( GridSettings ) ); 
		public static void SetUpGrid( GridControl grid ,GridSettings gridSettings ,object source )
		{
			// Columns come from the settings before the data source is attached; afterwards any
			// grid column without matching settings is removed.
			SetUpColumns( grid , gridSettings );
			RefreshData( grid , source );
			
			// remove columns that have no settings
			foreach ( Column column in new ArrayList( grid.Columns ) )
			{
				// The loop walks a copy of grid.Columns, because removing from the collection
				// while enumerating it directly would break the enumeration.
				if ( gridSettings.GetColumnSettings( column.FieldName ) == null )
				{
					grid.Columns.Remove( column );
				}
			}
			
			RefreshView( grid , gridSettings );
		}
		
		public static void RefreshData( GridControl grid , object source )
		{
			grid.DataSource = source;
		}
		
		public static void SetUpColumns( GridControl grid , GridSettings gridSettings )
		{
			// Clearing first means a repeat call replaces the columns rather than duplicating
			// them; they are added in the settings' order.
			grid.Columns.Clear();
			foreach ( ColumnSettings columnSettings in gridSettings.Columns )
			{
				grid.Columns.Add( MakeXceedColumn( columnSettings ) );
			}
		}
		
		/// <summary>
		/// Group titles are formatted last, after SetGroupedGrid has called UpdateGrouping.
		/// </summary>
		public static void RefreshView( GridControl grid , GridSettings gridSettings )
		{
			SetVisibleGrid( grid , gridSettings );
			SetSortedGrid( grid , gridSettings );
			SetGroupedGrid( grid , gridSettings );
			FormatGroupTitles( grid );
		}

		public static void SetSortedGrid ( GridControl grid , GridSettings gridSettings )
		{
			// Inside BeginInit/EndInit this clears the grid's sorted columns, then sets
			// SortDirection on each grid column named by a sorted setting, in GetSortedColumns
			// order.
			grid.BeginInit();
			gridSettings.ResetSortIndex();
			grid.SortedColumns.Clear();
			Column[] ColumnsArray = new Column[ gridSettings.GetSortedColumns().Count ];
			int index = 0;

			// fill
			foreach ( ColumnSettings columnSettings in gridSettings.GetSortedColumns() )
			{
				ColumnsArray[ index ] = grid.Columns[ columnSettings.Name ];
				ColumnsArray[ index ].SortDirection = columnSettings.SortDirection;
				index++;
			}

			grid.EndInit();
		}

		public static void SetVisibleGrid ( GridControl grid , GridSettings gridSettings )
		{
			gridSettings.ResetSortIndex();
			// Keyed by setting Name; Hashtable.Add throws ArgumentException if two settings share
			// a name.
			Hashtable VisibleProperties = new Hashtable();

			foreach ( ColumnSettings columnSettings in gridSettings.Columns )
			{
				VisibleProperties.Add( columnSettings.Name , columnSettings );
			}

			foreach ( Xceed.Grid.Column column in grid.Columns )
			{
				// A missing key yields null from the Hashtable, and such grid columns are hidden
				// in the else branch.
				ColumnSettings columnSettings = VisibleProperties[ column.FieldName ] as ColumnSettings;
				
                if ( columnSettings != null )
				{
					column.Visible     = columnSettings.Visible;
				    column.VisibleIndex= columnSettings.VisibleIndex;
					column.Width = columnSettings.Width;
				}
				else 
				{
					column.Visible = false;
				}
			}
		}

		/// <summary>
		/// Rebuilds group templates from scratch, one per grouped setting in GetGroupedColumns
		/// order, then UpdateGrouping regroups the rows.
		/// </summary>
		public static void SetGroupedGrid ( GridControl grid , GridSettings gridSettings )
		{
			gridSettings.ResetSortIndex();
			grid.GroupTemplates.Clear();
			
			foreach ( ColumnSettings columnSettings in gridSettings.GetGroupedColumns() )
			{
				AddXceedGroup( grid , columnSettings );
			}
			
			grid.UpdateGrouping();
		}

		/// <summary>
		/// The overload chain's defaults are: visible true, left alignment, no format string, no
		/// sort direction and sort index -1.
		/// </summary>
		public static ColumnSettings MakeColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly )
		{
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , true );
		}

		public static ColumnSettings MakeColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible )
		{
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , Xceed.Grid.HorizontalAlignment.Left  );
		}
		
		public static ColumnSettings MakeColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible , Xceed.Grid.HorizontalAlignment ha )
		{
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , null , ha , Xceed.Grid.SortDirection.None , -1 );
		}
		
		public static ColumnSettings MakeBooleanColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible )
		{
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , null , Xceed.Grid.HorizontalAlignment.Left , SortDirection.None , -1 );	
		}

		public static ColumnSettings MakeMoneyColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly )
		{
			return MakeMoneyColumn( gridSettings , fieldName , title , width , isReadOnly , true );
		}

		public static ColumnSettings MakeMoneyColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible )
		{
			// "#,##0.00", right-aligned: 1234.5 shows as "1,234.50" with comma grouping and a
			// period decimal, though the culture decides the separators. This string is not "C",
			// so MakeXceedColumn gives it no MoneyFormatProvider.
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , "#,##0.00" , Xceed.Grid.HorizontalAlignment.Right , Xceed.Grid.SortDirection.None , -1 );		
		}

		public static ColumnSettings MakeDebtColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly )
		{
			return MakeDebtColumn( gridSettings , fieldName , title , width , isReadOnly , true );
		}

		public static ColumnSettings MakeDebtColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible )
		{
			// Three format sections (positive; negative; zero), the last two a single space: 1500
			// shows "1,500.00", while -20 and 0 show a blank.
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , "#,##0.00; ; " , Xceed.Grid.HorizontalAlignment.Left , Xceed.Grid.SortDirection.None , -1 );		
		}

		public static ColumnSettings MakeDateColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly )
		{
			return MakeDateColumn( gridSettings , fieldName , title , width , isReadOnly , true );
		}

		public static ColumnSettings MakeDateColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible )
		{
			// The exact string "dd/MM/yyyy" is what makes MakeXceedColumn attach
			// DateFormatProvider; other date formats, such as the date-time one below, get no
			// provider.
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , "dd/MM/yyyy" , Xceed.Grid.HorizontalAlignment.Left , Xceed.Grid.SortDirection.None , -1 );		
		}
		public static ColumnSettings MakeDateColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible , Xceed.Grid.SortDirection sdirection , int sortIndex )
		{
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , "dd/MM/yyyy" , Xceed.Grid.HorizontalAlignment.Left , sdirection , sortIndex );		
		}

		public static ColumnSettings MakeDateTimeColumn( GridSettings gridSettings , string fieldName , string title , int width , bool isReadOnly , bool visible )
		{
			return MakeColumn( gridSettings , fieldName , title , width , isReadOnly , visible , "dd/MM/yyyy HH:mm" , Xceed.Grid.HorizontalAlignment.Left , Xceed.Grid.SortDirection.None , -1 );		
		}
        /// <summary>
        /// Registers the settings through AddColumnSettings and fills them in; VisibleIndex is the
        /// settings' column count read after that call, so it depends on the order of Make* calls.
        /// </summary>
        private static ColumnSettings MakeColumn(GridSettings gridSettings, string fieldName, string title, int width, bool isReadOnly, bool visible, string formatSpecifier, Xceed.Grid.HorizontalAlignment aligment, SortDirection sortDirection, int sortIndex)
        {
            ColumnSettings CSettings = gridSettings.AddColumnSettings(fieldName);
            CSettings.Title = title;
            CSettings.Width = width;
            CSettings.ReadOnly = isReadOnly;
            CSettings.Visible = visible;
            CSettings.VisibleIndex = gridSettings.Columns.Count;
            CSettings.FormatSpecifer = formatSpecifier;
            CSettings.Aligment = aligment;
            CSettings.SortDirection = sortDirection;
            CSettings.SortIndex = sortIndex;

            return CSettings;
        }

		/// <summary>
		/// Clears all grouping first, making formerly grouped columns visible, then hides this
		/// column and groups by it alone. The column must have settings, since the returned
		/// settings are used without a null check.
		/// </summary>
		public static void SetGroupAndHideGridInfo( GridSettings gridSettings , string columnName )
		{
			UnsetGroupAndViewGridInfo( gridSettings );
			gridSettings.GetColumnSettings(columnName).Visible = false;
			AddGroupGridInfo( gridSettings , columnName );
		}

		public static void UnsetGroupAndViewGridInfo( GridSettings gridSettings )
		{
			foreach ( ColumnSettings columnSettings in gridSettings.GetGroupedColumns() )
			{
				columnSettings.GroupIndex = -1;
				columnSettings.SortDirection = SortDirection.None;
                columnSettings.SortIndex = -1;
				columnSettings.Visible = true;
			}
		}
	
		/// <summary>
		/// A null list changes nothing and keeps the current grouping; otherwise grouping is
		/// cleared and rebuilt in the list's order.
		/// </summary>
		public static void SetGroupsGridInfo( GridSettings gridSettings , System.Collections.IList columnNames )
		{
			if ( columnNames == null )
			{
				return ;
			}			

			UnsetGroupGridInfo( gridSettings );
			AddGroupGridInfo( gridSettings , columnNames );
		}

		public static void SetGroupGridInfo( GridSettings gridSettings , string columnName )
		{
			UnsetGroupGridInfo( gridSettings );
			AddGroupGridInfo( gridSettings , columnName );
		}

		/// <summary>
		/// Clears grouping, sort direction and sort index on grouped settings only; unlike
		/// UnsetGroupAndViewGridInfo it leaves visibility as it is.
		/// </summary>
		public static void UnsetGroupGridInfo( GridSettings gridSettings )
		{
			foreach ( ColumnSettings columnSettings in gridSettings.GetGroupedColumns() )
			{
				columnSettings.GroupIndex = -1;
				columnSettings.SortDirection = SortDirection.None;
				columnSettings.SortIndex = -1;
			}		
		}

		public static void AddGroupGridInfo( GridSettings gridSettings , IList columnNames )
		{
			// Each element must be a string; list order sets the order of the group indexes.
			foreach ( string columnName in columnNames )
			{
				AddGroupGridInfo( gridSettings , columnName );
			}
		}

		public static void AddGroupGridInfo( GridSettings gridSettings , string columnName )
		{
			// Unknown names are ignored. GroupIndex is the grouped count read before this column
			// is marked, so with two columns already grouped it gets 2.
			ColumnSettings CSettings = gridSettings.GetColumnSettings(columnName);
			if ( CSettings != null )
			{
				CSettings.GroupIndex = gridSettings.GetGroupedColumns().Count;
			}				
		}

		/// <summary>
		/// Resets the style, then applies a stylesheet with one white data-row style and the given
		/// font on data, column-manager and group-manager rows; line colour, trimming and border
		/// are set directly on the grid after the stylesheet.
		/// </summary>
		public static void SetXceedStyle( GridControl grid , Font font )
		{
			grid.ResetStyle();
			grid.ResetGridLineColor();
			StyleSheet styleSheet = new StyleSheet();
			styleSheet.DataRows.Add( new VisualGridElementStyle() );
			styleSheet.DataRows[ 0 ].BackColor = Color.White;
			styleSheet.DataRows[ 0 ].Font = font;
			styleSheet.ColumnManagerRow.Font = font;
			styleSheet.GroupManagerRow.Font = font;
			styleSheet.Grid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
			grid.ApplyStyleSheet( styleSheet );
			grid.GridLineColor = Color.Gainsboro;
			grid.Trimming = StringTrimming.EllipsisCharacter;
			grid.BorderStyle = System.Windows.Forms.BorderStyle.None;
		}

		/// <summary>
		/// Asks WinAPI.GetCurrentThemeName to fill three 260-capacity buffers; when the second
		/// holds "Metallic" or "NormalColor" it returns LightGray, otherwise, or if the call
		/// throws, the row's own BackColor.
		/// </summary>
		public static Color GetBackColorGrid( GroupManagerRow gmr)
		{
            try
            {
                System.Text.StringBuilder largest = new System.Text.StringBuilder( 260 );
                System.Text.StringBuilder Theme = new System.Text.StringBuilder( 260 );
                System.Text.StringBuilder Color = new System.Text.StringBuilder( 260 );

                WinAPI.GetCurrentThemeName( largest , 260 , Theme , 260 , Color , 260 );

                switch ( Theme.ToString() )
                {
                    case "Metallic":
                    case "NormalColor":    
                        return System.Drawing.Color.LightGray;
                    default:
                        
                        return gmr.BackColor;

                }
            }
            catch
            {
            }
            return gmr.BackColor;
		}

		public static Xceed.Grid.Column MakeXceedColumn( ColumnSettings columnSettings )
		{
			// General
			DataBoundColumn column = new DataBoundColumn( columnSettings.Name );
			column.Title = columnSettings.Title;
			column.Width = columnSettings.Width;
			// Tag carries the minimum width; SetXceedColumnWidth casts it back to int as the floor
			// when stretching this column.
			column.Tag = columnSettings.MinWidth;
			column.ReadOnly = columnSettings.ReadOnly;
            column.Visible = columnSettings.Visible;

			// The provider is chosen by exact string: "dd/MM/yyyy" gets DateFormatProvider and "C"
			// gets MoneyFormatProvider. Every non-null format becomes the column's FormatSpecifier
			// either way.
			if ( columnSettings.FormatSpecifer != null )
			{
                if (columnSettings.FormatSpecifer == "dd/MM/yyyy")
                {
                    column.FormatProvider = DateFormatProvider.Instance;
                }
                if (columnSettings.FormatSpecifer == "C")
                {
                    column.FormatProvider = MoneyFormatProvider.Instance;
                }

				column.FormatSpecifier = columnSettings.FormatSpecifer;
			}

			// Coloring
			column.HorizontalAlignment = columnSettings.Aligment;

			return column;
		}
	
		/// <summary>
		/// Builds one group template: a header row that cannot be selected or made current, titled
		/// like "Status: Open", with the row and its margin coloured by GetBackColorGrid.
		/// </summary>
		public static void AddXceedGroup( GridControl grid , ColumnSettings column )
		{
			// Формат группирующей строки. 
			GroupManagerRow gmr = new GroupManagerRow();
			gmr.CanBeSelected = false;
			gmr.CanBeCurrent = false;
			gmr.TitleFormat = "%ColumnTitle%: %GroupTitle%";

			gmr.BackColor=GetBackColorGrid(gmr);
			// Формат группирующей области.
			GroupMargin groupMargin = new GroupMargin();
			groupMargin.BackColor=GetBackColorGrid(gmr);

			// Группа
			Group group = new Group( groupMargin );
			group.GroupBy = column.Name;
			group.HeaderRows.Add( gmr );
			if ( column.Title != null )
			{
				group.GroupByRowTitle = column.Title;
			}
			
			// Добавление 
			grid.GroupTemplates.Add( group );
		}

		public static void FormatGroupTitles( GridControl grid )
		{
			FormatGroupTitles( grid.Groups );
		}

		public static void FormatGroupTitles( ReadOnlyGroupList groups )
		{
			foreach ( Group group in groups )
			{
				group.Title = FormatGroupTitle( group.Title );
				FormatGroupTitles( group.Groups );
			}
		}

		public static string FormatGroupTitle( string name )
		{			
			// Plain substring replacement: " 0:00:00" (a date's midnight time part) is removed,
			// and "False" and "True" become "Нет" and "Да" anywhere in the title, so "Paid: True"
			// becomes "Paid: Да".
			return name.Replace( " 0:00:00" , "" ).Replace( "False" , "Нет" ).Replace( "True" , "Да" );
		}

		//Устанавливает размер одной (!) колонки в гриде
		public static void SetXceedColumnWidth(GridControl grid, int ColumnNumber, int Count)
		{
			//Подсчитываем количество видимых (!) колонок
			int VWidthTotal = 0;
			// ColumnNumber indexes the visible columns only, not grid.Columns; an index past them
			// throws from the ArrayList indexer.
			ArrayList NewColumnsListVis = new ArrayList();
			foreach( Column clmnVis in grid.Columns )
			if( clmnVis.Visible ) NewColumnsListVis.Add(clmnVis); 
			if( NewColumnsListVis.Count == 0 ) return;
			//Узнаем общую ширину всех колонок
			for( int i = 0; i < NewColumnsListVis.Count; i++ ) 
				VWidthTotal = VWidthTotal + (((Column)NewColumnsListVis[i]).Width);
			//Узнаем размеры того что является не колонкой
			//1. Ширина скрол-бара (если не AutoSize (Vertical или None)
			int iScrollWidth;
			// Reserves the vertical scrollbar width plus 4 when ScrollBars is None or Vertical,
			// and nothing otherwise; 20 pixels per group template and the row selector's width are
			// reserved as well.
			if( (grid.ScrollBars == Xceed.Grid.GridScrollBars.None)||(grid.ScrollBars == Xceed.Grid.GridScrollBars.Vertical) ) iScrollWidth = SystemInformation.VerticalScrollBarWidth + 4;
			else iScrollWidth = 0;
			//2. Ширину группировки по колонкам
			int iGrouping = grid.GroupTemplates.Count * 20;
			//3. Ширину колонки выделения
			if( grid.RowSelectorPane.Visible == true )
				iGrouping += grid.RowSelectorPane.Width;
			//Узнаем ширину колонки
			Xceed.Grid.Column IgnoreColumn = (Xceed.Grid.Column)NewColumnsListVis[ ColumnNumber ];

			//Запоминаем минимальный размер колонки
			int MinWidth;
			// The floor is the Tag set by MakeXceedColumn; without a Tag the current width is the
			// floor, so the column can only grow.
			if( IgnoreColumn.Tag == null )
				MinWidth = IgnoreColumn.Width;
			else
				MinWidth = (int)IgnoreColumn.Tag;
			//Задаем новый размер ширины колонки (при этом добавляем 1 на всякий случай,
			//чтобы уж точно не было горизонтального скрол-бара)
			int NewWidth = IgnoreColumn.Width + grid.Width - (VWidthTotal + iGrouping + iScrollWidth + 1);
			// Example: a grid 600 wide with visible widths 100, 200 and 150 (total 450), one group
			// (20), no row selector and a scroll allowance of 21. Column 1 goes from 200 to 200 +
			// 600 - (450 + 20 + 21 + 1) = 308, applied only because it exceeds the floor.
			if( NewWidth > MinWidth )
				IgnoreColumn.Width = NewWidth;
		}

		/// <summary>
		/// Maps each ColumnInfo's type to a Make* method (ShortDate, Currency and Boolean; anything
		/// else gets a plain column with no format). Sort direction, sort index and MinWidth are
		/// then overwritten from the ColumnInfo, so the starting width becomes the floor that
		/// SetXceedColumnWidth will not shrink below. Returns the same settings object.
		/// </summary>
		public static GridSettings FillGridSettings( GridSettings settings , System.Collections.IList columninfoarray )
		{
			foreach ( ColumnInfo column in columninfoarray )
			{
                switch( column.ColumnType )
                {
                    case GridColumnTypes.ShortDate:
                        MakeDateColumn( settings , column.FieldName , column.Title , column.Width , column.ReadOnly , column.Visible );
                        break;
                    case GridColumnTypes.Currency:
                        MakeMoneyColumn( settings , column.FieldName , column.Title , column.Width , column.ReadOnly , column.Visible );
                        break;
                    case GridColumnTypes.Boolean:
                        MakeBooleanColumn( settings , column.FieldName , column.Title , column.Width , column.ReadOnly , column.Visible );
                        break;
                    default:
                        MakeColumn( settings , column.FieldName , column.Title , column.Width , column.ReadOnly , column.Visible );
                        break;
                }
                settings.GetColumnSettings(column.FieldName).SortDirection = column.SortDir;
                settings.GetColumnSettings(column.FieldName).SortIndex = column.SortIndex;
				settings.GetColumnSettings(column.FieldName).MinWidth = column.Width;
            }
			return settings;
		}

		private GridHelper()
		{
		}
	}
}
