/*
 * Static helpers move column settings between a GridLayout description and an Xceed GridControl.
 * The creator methods add GridRowProxy entries to the layout, storing width in Priority, read-only
 * in Frozen, position in MinWidth and sort order in MaxWidth. ToGridColumn and
 * ApplyColumnVisibility read those same properties back onto grid columns. BindGrid is the full
 * path: it rebuilds the columns, sets the data source, drops columns the layout does not list, and
 * then applies visibility, sorting, grouping and group-title localization in that order. Other
 * helpers reset or reorder layout entries, style the grid, and widen one column to fill free
 * space.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using log4net;
using Xceed.Grid;
using Xceed.Grid.Collections;
using App.Resources;
using App.CreditorDemands;
using HorizontalAlignment = Xceed.Grid.HorizontalAlignment;

namespace App.Grid
{
    /// <summary>
    /// Помощник для работы с grid
    /// </summary>
    public sealed class GridColumnBuilder
    {
        #region Static fields

        private static ILog Log = LogManager.GetLogger(typeof(GridLayout));

        #endregion

        #region Constructors

        /// <summary>
        /// The constructor is private because every member is static, so no instance is ever
        /// needed.
        /// </summary>
        private GridColumnBuilder()
        {
        }
        #endregion

        #region Public methods

        public static void BindGrid(GridControl grid, GridLayout info, object dataSource)
        {
            // Columns are rebuilt from the layout first and the data is attached second. Pruning
            // comes after both, so it sees every column the grid holds once it is bound.
            BuildColumns(grid, info);
            SetDataSource(grid, dataSource);

            //  Очищаем столбцы с несуществующими полями.
            foreach (Column column in new ArrayList(grid.Columns))
            {
                // The loop runs over an ArrayList copy, so removing from grid.Columns does not
                // disturb the enumeration. Any column whose FieldName has no layout entry is
                // removed.
                if (info.FindColumn(column.FieldName) == null)
                {
                    grid.Columns.Remove(column);
                }
            }

            //  Вставляем нужный порядок столбцов.
            ApplyLayout(grid, info);
            return;
        }

        /// <summary>
        /// Заполнить grid данными
        /// </summary>
        /// <param name="grid">Устанавливается значение свойства DataSourse</param>
        public static void SetDataSource(GridControl grid, object dataSource)
        {
            grid.DataSource = dataSource;
        }

        /// <summary>
        /// Создать столбцы для полей
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="info"></param>
        public static void BuildColumns(GridControl grid, GridLayout info)
        {
            // Clearing first means repeated calls replace the grid's columns with exactly one
            // column per layout entry, in layout order.
            grid.Columns.Clear();
            foreach (GridRowProxy column in info.Columns)
            {
                grid.Columns.Add(ToGridColumn(column));
            }
        }

        #region Сортировка, группировка, и порядок

        /// <summary>
        /// Применить сортировку и группировку
        /// </summary>
        public static void ApplyLayout(GridControl grid, GridLayout info)
        {
            // The steps run in this order: visibility and positions, then sort directions, then
            // group templates. Group titles are translated last, after ApplyGrouping has called
            // UpdateGrouping, so the translation works on the current groups.
            ApplyColumnVisibility(grid, info);
            ApplySortOrder(grid, info);
            ApplyGrouping(grid, info);
            RefreshGroupTitles(grid);
        }

        /// <summary>
        /// Применить сортировку
        /// </summary>
        public static void ApplySortOrder(GridControl grid, GridLayout info)
        {
            // BeginInit/EndInit bracket the changes so the grid receives them as one batch. The
            // layout's own ApplySortOrder runs first, as it does in the other Apply methods.
            grid.BeginInit();
            
            info.ApplySortOrder();

            grid.SortedColumns.Clear();

            Column[] sortColumns = new Column[info.GetGroupedColumns().Count];
            int i  = 0;
            // Each grouped layout entry is looked up in grid.Columns by Name, and its
            // SortDirection is copied onto that grid column.
            foreach (GridRowProxy columnInfo in info.GetGroupedColumns())
            {
                sortColumns[i] = grid.Columns[columnInfo.Name];
                sortColumns[i].SortDirection = columnInfo.SortDirection;
                i++;
            }
            grid.EndInit();
        }

        /// <summary>
        /// Применить порядок столбцов
        /// </summary>
        public static void ApplyColumnVisibility(GridControl grid, GridLayout info)
        {
            info.ApplySortOrder();

            // Indexes the layout entries by Name so each grid column can be matched in one lookup.
            // Hashtable.Add throws ArgumentException if two entries share a name.
            Hashtable columnInfoByName = new Hashtable();
            foreach (GridRowProxy columnInfo in info.Columns)
            {
                columnInfoByName.Add(columnInfo.Name, columnInfo);
            }

            foreach (Column column in grid.Columns)
            {
                GridRowProxy columnInfo = columnInfoByName[column.FieldName] as GridRowProxy;
                if (columnInfo != null)
                {
                    column.Visible = columnInfo.Visible;

                    // MinWidth holds the entry's position (CreateColumn fills it from the column
                    // count) and Priority holds its width, so here they become VisibleIndex and
                    // Width.
                    column.VisibleIndex = columnInfo.MinWidth;
                    column.Width = columnInfo.Priority;
                    
                }
                else
                {
                    // A grid column with no layout entry stays in the grid but is hidden.
                    column.Visible = false;
                }
            }
        }

        /// <summary>
        /// Применить группировку
        /// </summary>
        public static void ApplyGrouping(GridControl grid, GridLayout info)
        {
            info.ApplySortOrder();
            
            // Existing templates are cleared, so each call rebuilds grouping from scratch: one
            // group template per entry from GetSortedColumns, in that order.
            grid.GroupTemplates.Clear();
            foreach (GridRowProxy columnInfo in info.GetSortedColumns())
            {
                AddGroupTemplate(grid, columnInfo);
            }
            grid.UpdateGrouping();
        }

        #endregion

        #region Добавление/удаление столбцов

        /// <summary>
        /// These short overloads fill in defaults before reaching the private CreateColumn:
        /// read-only true, no format, left alignment, SortDirection.None and sort order -1.
        /// </summary>
        public static GridRowProxy CreateColumn(GridLayout info, string name, string title, int width, bool visible)
        {
            return CreateColumn(info, name, title, width, visible, true);
        }

        public static GridRowProxy CreateColumn(GridLayout info, string name, string title, int width, bool visible, bool readOnly)
        {
            return CreateColumn(info, name, title, width, visible, readOnly, null, HorizontalAlignment.Left, SortDirection.None, -1);
        }

        public static GridRowProxy CreateColumn(GridLayout info, string name, string title, int width, bool visible, bool readOnly, HorizontalAlignment halign)
        {
            return CreateColumn(info, name, title, width, visible, readOnly, null, halign, SortDirection.None, -1);
        }
        public static GridRowProxy CreateColumn2( GridLayout info, string name, string title, int width, bool visible, bool readOnly)
        {
            return CreateColumn(info, name, title, width, visible, readOnly, null, HorizontalAlignment.Left, SortDirection.None, -1);
        }

        public static GridRowProxy CreateCenteredColumn2(  GridLayout info, string name, string title, int width, bool visible)
        {
            return CreateCenteredColumn(info, name, title, width, visible, true);
        }

        public static GridRowProxy CreateCenteredColumn(  GridLayout info, string name, string title, int width, bool visible, bool readOnly)
        {
            // This is the centered variant: its format comes from StringTable.CachedString943 and
            // its alignment is Center.
            return CreateColumn(info, name, title, width, visible, readOnly, StringTable.CachedString943(), HorizontalAlignment.Center, SortDirection.None, -1);
        }

        /// <summary>
        /// This overload yields a left-aligned, read-only column with the lA format, by way of
        /// CreateFormattedColumn2.
        /// </summary>
        public static GridRowProxy CreateCenteredColumn(  GridLayout info, string name, string title, int width, bool visible)
        {
            return CreateFormattedColumn2(info, name, title, width, visible, true);
        }

        public static GridRowProxy CreateFormattedColumn2(  GridLayout info, string name, string title, int width, bool visible, bool readOnly)
        {
            return CreateColumn(info, name, title, width, visible, readOnly, StringTable.lA(), HorizontalAlignment.Left, SortDirection.None, -1);
        }

        public static GridRowProxy CreateFormattedColumn(  GridLayout info, string name, string title, int width, bool visible)
        {
            return CreateFormattedColumn(info, name, title, width, visible, true);
        }

        public static GridRowProxy CreateFormattedColumn(  GridLayout info, string name, string title, int width, bool visible, bool readOnly)
        {
            return CreateColumn(info, name, title, width, visible, readOnly, StringTable.la(), HorizontalAlignment.Left, SortDirection.None, -1);
        }

        /// <summary>
        /// Добавить новый столбец
        /// </summary>
        public static GridRowProxy CreateSortedColumn(  GridLayout info, string name, string title, int width, bool visible, bool readonly_0, SortDirection sortDirection, int sortOrder)
        {
            // This is the only public creator that passes a sort direction and order through. Its
            // format is la, the one ToGridColumn pairs with DateTimeFormatter.
            return CreateColumn(info, name, title, width, visible, readonly_0, StringTable.la(), HorizontalAlignment.Left, sortDirection, sortOrder);
        }

        public static GridRowProxy CreateTextColumn(  GridLayout info, string name, string title, int width, bool visible, bool readOnly)
        {
            return CreateColumn(info, name, title, width, visible, readOnly, StringTable.lB(), HorizontalAlignment.Left, SortDirection.None, -1);
        }
        /// <summary>
        /// Добавить новый столбец
        /// </summary>
        private static GridRowProxy CreateColumn(  GridLayout info, string name, string title, int width, bool visible, bool readOnly, string format, HorizontalAlignment halign, SortDirection sortDirection, int sortOrder)
        {
            // AddColumn registers the named entry in the layout. The lines that follow map the
            // arguments onto its properties: width to Priority, readOnly to Frozen, sortOrder to
            // MaxWidth, title to Description.
            GridRowProxy ec = info.AddColumn(name);
            ec.Description = title;
            ec.Priority = width;
            ec.Frozen = readOnly;
            ec.Visible = visible;
            // The position is the column count read after AddColumn. If AddColumn appends, the
            // third column added gets MinWidth 3.
            ec.MinWidth = info.Columns.Count;
            ec.Format = format;
            ec.HorizontalAlignment = halign;
            ec.SortDirection = sortDirection;
            ec.MaxWidth = sortOrder;
            return ec;
        }

        /// <summary>
        /// Скрыть столбец, остальные сделать видимыми
        /// </summary>
        public static void HideColumn(GridLayout info, string name)
        {
            // Every column is reset and made visible first, so only the named one ends up hidden.
            // It is then given the end Depth by MoveColumnToEnd.
            ResetColumns(info);
            info.FindColumn(name).Visible = false;
            MoveColumnToEnd(info, name);
        }

        /// <summary>
        /// Сбросить состояние всех столбцов и сделать их видимыми
        /// </summary>
        /// <param name="info"></param>
        public static void ResetColumns(GridLayout info)
        {
            foreach (GridRowProxy ec in info.GetSortedColumns())
            {
                // SortDirection.None and MaxWidth -1 match the creators' defaults for an unsorted
                // column. ResetColumnState clears the same three values but leaves Visible alone.
                ec.Depth = -1;
                ec.SortDirection = SortDirection.None;
                ec.MaxWidth = -1;
                ec.Visible = true;
            }
        }

        /// <summary>
        /// Сделать несколько столбцов видимыми
        /// </summary>
        public static void ResetAndShowColumns(GridLayout info, IList names)
        {
            // A null list returns before any reset, so the layout stays untouched.
            if (names == null)
            {
                return;
            }
            
            ResetColumnState(info);
            ShowColumns(info, names);
        }

        /// <summary>
        /// Сбросить состояние всех столбцов и отобразить столбец
        /// </summary>
        public static void ShowColumn(GridLayout info, string name)
        {
            ResetColumnState(info);
            // Unlike HideColumn, this does not change Visible. It only clears the ordering state
            // and moves the named column to the end.
            MoveColumnToEnd(info, name); 
        }

        /// <summary>
        /// Сбросить состояние всех столбцов
        /// </summary>
        /// <param name="info"></param>
        public static void ResetColumnState(GridLayout info)
        {
            foreach (GridRowProxy ec in info.GetSortedColumns())
            {
                ec.Depth = -1;
                ec.SortDirection = SortDirection.None;
                ec.MaxWidth = -1;
            }
        }

        /// <summary>
        /// Отобразить несколько столбцов
        /// </summary>
        public static void ShowColumns(GridLayout info, IList names)
        {
            foreach (string name in names)
            {
                MoveColumnToEnd(info, name);
            }
        }
        
        /// <summary>
        /// Переместить столбец в конец
        /// </summary>
        /// <param name="info"></param>
        /// <param name="name"></param>
        public static void MoveColumnToEnd(GridLayout info, string name)
        {
            GridRowProxy ec = info.FindColumn(name);
            if (ec != null)
            {
                // Depth is set to the current count of GetSortedColumns. An unknown name is
                // ignored.
                ec.Depth = info.GetSortedColumns().Count;
            }
        }

        #endregion

        /// <summary>
        /// Установить стиль grid'а
        /// </summary>
        public static void ApplyGridStyle(GridControl grid, Font font)
        {
            // Styles and line color are reset first so nothing from an earlier call carries over.
            grid.ResetStyle();
            grid.ResetGridLineColor();

            StyleSheet stileSheet = new StyleSheet();
            // One data-row style is added so that DataRows[0] exists before it is configured.
            stileSheet.DataRows.Add(new VisualGridElementStyle());
            stileSheet.DataRows[0].BackColor = Color.White;
            stileSheet.DataRows[0].Font = font;
            
            stileSheet.ColumnManagerRow.Font = font;
            
            stileSheet.GroupManagerRow.Font = font;

            stileSheet.Grid.Trimming = StringTrimming.EllipsisCharacter;

            grid.ApplyStyleSheet(stileSheet);
            
            // These grid-level settings come after ApplyStyleSheet, so they are the values the
            // grid ends with.
            grid.GridLineColor = Color.Gainsboro;
            grid.Trimming = StringTrimming.EllipsisCharacter;
            grid.BorderStyle = BorderStyle.None;
            
        }
        
        /// <summary>
        /// определение цвета фона groupRow
        /// </summary>
        public static Color GetGroupRowColor(GroupManagerRow row)
        {
            //  Определение цвета для первого уровня группировки.
            try
            {
                // Each buffer holds 260 characters, the size passed for it to GetCurrentThemeName.
                // Only the color-scheme name is read.
                var themeFile = new StringBuilder(260);
                var colorName = new StringBuilder(260);
                var sizeName = new StringBuilder(260);
                NativeMethods.GetCurrentThemeName(themeFile, 260, colorName, 260, sizeName, 260);

                string themeColor = colorName.ToString();
                // LightGray is returned only when the scheme name differs from lb and equals lC or
                // lc. Every other name, and any exception from the native call, falls back to the
                // row's own BackColor.
                if (themeColor != StringTable.lb())
                {
                    if (themeColor == StringTable.lC() || themeColor == StringTable.lc())
                    {
                        return Color.LightGray;
                    }
                }
            }
            catch { }
            return row.BackColor;
        }

        /// <summary>
        /// Создать столбец
        /// </summary>
        public static Column ToGridColumn(GridRowProxy info)
        {
            // Builds one bound column from a layout entry: Description goes to Title, Priority to
            // Width, Frozen to ReadOnly, and Index to Tag. FitColumnToViewport later reads that
            // Tag as the column's default width.
            Xceed.Grid.Column column = new DataBoundColumn(info.Name);
            column.Title = info.Description;
            column.Width = info.Priority;
            column.Tag = info.Index;
            column.ReadOnly = info.Frozen;
            column.Visible = info.Visible;

            //  Применяем формат.
            if (info.Format != null)
            {
                //  ВАЖНО !!! Применяем формат даты.
                if (info.Format == StringTable.la())
                {
                    column.FormatProvider = DateTimeFormatter.Instance;
                }
                //  ВАЖНО !!! Применяем формат числа.
                if (info.Format == StringTable.CachedString963())
                {
                    column.FormatProvider = DecimalFormatter.Instance;
                }
                // The la format gets DateTimeFormatter and the CachedString963 format gets
                // DecimalFormatter. Any other non-null format is set as a specifier with no
                // provider chosen here, and a null format leaves the column's defaults in place.
                column.FormatSpecifier = info.Format;
            }

            //  Применяем горизонтальное выравнивание.
            column.HorizontalAlignment = info.HorizontalAlignment;

            return column;
        }

        /// <summary>
        /// Добавить группу
        /// </summary>
        public static void AddGroupTemplate(GridControl grid, GridRowProxy columnInfo)
        {
            // The header row cannot be selected or made current, and its TitleFormat comes from
            // StringTable.lD.
            GroupManagerRow headerRow = new GroupManagerRow();
            headerRow.CanBeSelected = false;
            headerRow.CanBeCurrent = false;
            headerRow.TitleFormat = StringTable.lD();
            // GetGroupRowColor returns the header's existing BackColor unless the theme check
            // picks LightGray. The group margin then gets the same color.
            headerRow.BackColor = GridColumnBuilder.GetGroupRowColor(headerRow);

            Group group = new Group(new GroupMargin() { BackColor = GridColumnBuilder.GetGroupRowColor(headerRow) });

            group.GroupBy = columnInfo.Name;

            group.HeaderRows.Add(headerRow);

            // The group-by title is overridden only when the entry has a Description.
            if (columnInfo.Description != null)
            {
                //  Установка заголовка из имени группирующего столбца
                group.GroupByRowTitle = columnInfo.Description;
            }

            grid.GroupTemplates.Add(group);
        }
        
        /// <summary>
        /// обновление заголовков групп
        /// </summary>
        public static void RefreshGroupTitles(GridControl grid)
        {
            TranslateGroupTitles(grid.Groups);
        }

        /// <summary>
        /// обновление заголовков групп
        /// </summary>
        public static void TranslateGroupTitles(ReadOnlyGroupList groupsList)
        {
            // Recurses into each group's subgroups, so titles at every nesting level are
            // localized.
            foreach (Group @group in groupsList)
            {
                @group.Title = GridColumnBuilder.LocalizeTitle(@group.Title);
                TranslateGroupTitles(@group.Groups);
            }
        }

        public static string LocalizeTitle(string title)
        {
            // The three replacements run in sequence, so a later one also acts on any text
            // produced by an earlier one.
            return title.Replace(StringTable.ld(), StringTable.ao()).Replace(StringTable.lE(), StringTable.le()).Replace(StringTable.lF(), StringTable.lf());
        }

        /// <summary>
        /// Настройка якоря
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="columnIndex"></param>
        /// <param name="groupLevels"></param>
        public static void FitColumnToViewport(GridControl grid, int columnIndex, int groupLevels)
        {
            int totalWidth = 0;
            ArrayList visibleColumns = new ArrayList();
            // Get Columns
            foreach (Xceed.Grid.Column column in grid.Columns)
            {
                // Only visible columns count here. columnIndex is an index into this visible list,
                // not into grid.Columns.
                if (column.Visible)
                {
                    visibleColumns.Add(column);
                }
            }

            if (visibleColumns.Count == 0)
            {
                return;
            }

            for (int i = 0; i < visibleColumns.Count; i++)
            {
                totalWidth += ((Xceed.Grid.Column)visibleColumns[i]).Width;
            }

            // Reserves the vertical scrollbar width plus 4 pixels when ScrollBars is Vertical or
            // None, and nothing otherwise.
            int borders = grid.ScrollBars == GridScrollBars.Vertical || grid.ScrollBars == GridScrollBars.None ? SystemInformation.VerticalScrollBarWidth + 4 : 0;
            
            // Each group template is allowed 20 pixels of indent, plus the row selector pane width
            // when that pane is shown.
            int groupsWidth = grid.GroupTemplates.Count * 20;
            if (grid.RowSelectorPane.Visible)
            {
                groupsWidth += grid.RowSelectorPane.Width;
            }

            Xceed.Grid.Column columnFrom = visibleColumns[columnIndex] as Xceed.Grid.Column;
            // The default width is the Tag value (set from the entry's Index in ToGridColumn) or,
            // when there is no Tag, the current width.
            int columnFromDefaultWidth = (columnFrom.Tag == null ? columnFrom.Width : (int)columnFrom.Tag);

            // Adds the grid's spare width to this column. For example, take Width 100, grid 800
            // and visible total 600; two templates plus a 20 px selector give 60, and a scrollbar
            // of 17+4 gives 21. Then 100 + 800 - (600 + 60 + 21 + 1) = 218.
            int columnFromWidth = columnFrom.Width + grid.Width - (totalWidth + groupsWidth + borders + 1);
            // The column only grows. A result that does not exceed the default width leaves the
            // column unchanged, so a crowded grid never shrinks it.
            if (columnFromWidth > columnFromDefaultWidth)
            {
                columnFrom.Width = columnFromWidth;
            }
        }
        #endregion

        #region Состояние

        /// <summary>
        /// Взять состояния грида из списка описаний столбцов
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="states"></param>
        public static GridLayout ApplyColumnSpecs(GridLayout grid, IList states)
        {
            // Picks the creator by Action: a gives the la-formatted column, B the centered one, b
            // CreateColumn2, and any other value the plain left-aligned column without a format.
            foreach (ColumnDefinition stateInfo in states)
            {
                if (stateInfo.Action == ColumnAction.a)
                {
                    GridColumnBuilder.CreateFormattedColumn(grid, stateInfo.FieldName, stateInfo.Title, stateInfo.Width, stateInfo.Visible, stateInfo.ReadOnly);
                }
                else if (stateInfo.Action == ColumnAction.B)
                {
                    GridColumnBuilder.CreateCenteredColumn(grid, stateInfo.FieldName, stateInfo.Title, stateInfo.Width, stateInfo.Visible, stateInfo.ReadOnly);
                }
                else if (stateInfo.Action == ColumnAction.b)
                {
                    GridColumnBuilder.CreateColumn2(grid, stateInfo.FieldName, stateInfo.Title, stateInfo.Width, stateInfo.Visible, stateInfo.ReadOnly);
                }
                else
                {
                    GridColumnBuilder.CreateColumn(grid, stateInfo.FieldName, stateInfo.Title, stateInfo.Width, stateInfo.Visible, stateInfo.ReadOnly);
                }
                // Each new entry is found again by FieldName. Sort is copied over, VisibleIndex
                // (the sort order) goes into MaxWidth, and Width goes into Index, which
                // ToGridColumn turns into the Tag that FitColumnToViewport treats as the default
                // width.
                grid.FindColumn(stateInfo.FieldName).SortDirection = stateInfo.Sort;
                grid.FindColumn(stateInfo.FieldName).MaxWidth = stateInfo.VisibleIndex;
                grid.FindColumn(stateInfo.FieldName).Index = stateInfo.Width;
            }
            // Returns the same layout object that was passed in.
            return grid;
        }
        #endregion
    }
}
