/*
 * Holds one column's saved settings (field name, title, width, visibility, edit lock, sort
 * direction and order, position and column kind) as public fields.
 * GridColumnBuilder.ApplyColumnSpecs reads a list of these to recreate columns in a GridLayout. It
 * picks the creator method by Action, then copies Sort, VisibleIndex and Width onto the created
 * column.
 */
using System;
using Xceed.Grid;

namespace App.Grid
{
    /// <summary>
    /// Состояния colimn'ов для восстановления
    /// </summary>
    public class ColumnDefinition
    {
        /// <summary>
        /// Имя столбца
        /// </summary>
        public string FieldName;

        /// <summary>
        /// Заголовок
        /// </summary>
        public string Title;
        /// <summary>
        /// Ширина
        /// </summary>
        public int Width;

        /// <summary>
        /// Видимость
        /// </summary>
        public bool Visible;

        /// <summary>
        /// Доступен для редактирования (true) или нет (false)
        /// </summary>
        public bool ReadOnly;

        /// <summary>
        /// Sort Direction Setting
        /// </summary>
        public SortDirection Sort;

        /// <summary>
        /// Sort Order.
        /// </summary>
        public int VisibleIndex = -1;

        /// <summary>
        /// Порядок столбца
        /// </summary>
        public int Position = -1;


        /// <summary>
        /// Тип столбца
        /// </summary>
        public ColumnAction Action;

        /// <summary>
        /// Each overload sets the five common fields. The longer variants also set Position (the
        /// leading order argument), Action, or Sort together with VisibleIndex. Fields that an
        /// overload does not take keep their defaults: -1 for VisibleIndex and Position, and the
        /// zero value of the SortDirection and ColumnAction enums.
        /// </summary>
        public ColumnDefinition(string name, string title, int width, bool visible, bool readOnly)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
        }

        public ColumnDefinition(int order, string name, string title, int width, bool visible, bool readOnly)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
            // The leading order argument is stored only in Position and leaves VisibleIndex at -1.
            Position = order;
        }

        public ColumnDefinition(string name, string title, int width, bool visible, bool readOnly, ColumnAction columnType)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
            // Action decides which GridColumnBuilder creator ApplyColumnSpecs calls for this
            // definition; for example, B leads to the centered column.
            Action = columnType;
        }

        public ColumnDefinition(int order, string name, string title, int width, bool visible, bool readOnly, ColumnAction columnType)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
            Action = columnType;

            Position = order;
        }

        /// <summary>
        /// The sortOrder argument is stored in VisibleIndex, so VisibleIndex carries the sort order
        /// rather than a display position. ApplyColumnSpecs copies it into the layout entry's
        /// MaxWidth.
        /// </summary>
        public ColumnDefinition(string name, string title, int width, bool visible, bool readOnly, SortDirection sortDirection, int sortOrder)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
            Sort = sortDirection;
            VisibleIndex = sortOrder;
        }

        public ColumnDefinition(int order, string name, string title, int width, bool visible, bool readOnly, SortDirection sortDirection, int sortOrder)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
            Sort = sortDirection;
            VisibleIndex = sortOrder;

            Position = order;
        }

        public ColumnDefinition(string name, string title, int width, bool visible, bool readOnly, ColumnAction columnType, SortDirection sortDirection, int sortOrder)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
            Action = columnType;
            Sort = sortDirection;
            VisibleIndex = sortOrder;
        }

        public ColumnDefinition(int order, string name, string title, int width, bool visible, bool readOnly, ColumnAction columnType, SortDirection sortDirection, int sortOrder)
        {
            FieldName = name;
            Title = title;
            Width = width;
            ReadOnly = readOnly;
            Visible = visible;
            Action = columnType;
            Sort = sortDirection;
            VisibleIndex = sortOrder;

            Position = order;
        }

        /// <summary>
        /// Returns Title, so anything that shows the object through ToString displays the heading
        /// rather than the type name. A null Title yields null.
        /// </summary>
        public override string ToString()
        {
            return Title;
        }
    }
}
