using System.Collections.Generic;
using Excel = Microsoft.Office.Interop.Excel;

namespace GARTARO.Data.CS.Documents.ExportExcel
{
    /// <summary>
    /// The values are strings because they travel as the JSON "exportType" field.
    /// </summary>
    public abstract class ExportExcelType
    {
        public const string currentProcedure = "0";
        public const string byProcedure = "1";
        public const string byManager = "2";
    }

    /// <summary>
    /// Информационное содержимое таблицы для отправки в Excel
    /// </summary>
    public interface IExportExcelTable
    {
        /// <summary>
        /// Имена колонок
        /// </summary>
        string[] ColumnNames { get; }
        /// <summary>
        /// Ширина каждой колонки
        /// </summary>
        double[] ColumnWidth { get; }
        /// <summary>
        /// Имя файла
        /// </summary>
        string FileName { get; }
        /// <summary>
        /// Путь к каталогу для сохранения
        /// </summary>
        string FolderPath { get; }
        /// <summary>
        /// Строки таблицы
        /// </summary>
        IEnumerable<IExportExcelRow> Rows { get; }

        /// <summary>
        /// Подготавливаем данные для формирование Excel
        /// </summary>
        void PrepeData();

        /// <summary>
        /// Поставить данные подвала, если, таковой имеется
        /// </summary>
        /// <param name="workSheet">Рабочая область</param>
        void SetFooter(Excel.Worksheet workSheet);

        /// <summary>
        /// Задать формат ячейки по содержимому строки, можно 
        /// декомпозировать с методом ApplyDefaultCellFormatAndSetValue
        /// </summary>
        /// <param name="formatRange">Ячейка для которой задаём формат</param>
        /// <param name="excelRow">Содержимое таблицы</param>
        /// <returns>true, если задаеться формат и значение ячейки и false, вызывать ApplyDefaultCellFormatAndSetValue</returns>
        bool ApplyCellFormatAndSetValue(Excel.Range formatRange, object excelRow);

        /// <summary>
        /// Заполнения таблицы Excel
        /// </summary>
        /// <param name="TraceProgress">Делегат для трассирования состояния работы</param>
        /// <param name="workSheet">Рабочая область</param>
        /// <returns>Если использется метод SendTable(), то вернуть false</returns>
        bool TableFilling(System.Action<string, int> TraceProgress, Excel.Worksheet workSheet);
    }


    /// <summary>
    /// Интерфейс для содержимого строки таблицы
    /// </summary>
    public interface IExportExcelRow
    {
        /// <summary>
        /// Метод возвращает содержимое строки.
        /// (Контроллер последовательно вставляет ячейки по индексу[равной текущей позиции строки] - свиязь с Excel.Range)
        /// </summary>
        /// <returns>Массив object, по размерности можно догадаться</returns>
        object[] GetExcelRow();
    }
}
