/*
 * Writes a list of delivery records to a new .xlsx file with one sheet named DeliveryDetails.
 * Property names of DeliveryDetails become a bold header row, and each record becomes one row of
 * text cells in the same property order. The result is a bool rather than an exception, so callers
 * only learn whether the export succeeded.
 */
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using MIRENOR.API.Models;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace MIRENOR.API.Service
{
    public class ExcelService
    {
        /// <summary>
        /// Any exception, such as a locked file or a bad path, is swallowed and turned into false.
        /// </summary>
        public static bool ExportDeliveryDetailsToExcelSafe(List<DeliveryDetails> deliveries, string filePath)
        {
            try
            {
                // Удаляем файл, если он уже существует
                if (File.Exists(filePath))
                {
                    // The old file is removed so the workbook is always built from scratch.
                    File.Delete(filePath);
                }

                // Создаём документ Excel
                using (SpreadsheetDocument document = SpreadsheetDocument.Create(filePath, SpreadsheetDocumentType.Workbook))
                {
                    // Добавляем рабочую книгу
                    WorkbookPart workbookPart = document.AddWorkbookPart();
                    workbookPart.Workbook = new Workbook();

                    // Добавляем стили
                    var stylesPart = workbookPart.AddNewPart<WorkbookStylesPart>();
                    // The stylesheet must exist before cells refer to StyleIndex values in it.
                    stylesPart.Stylesheet = GenerateStylesheet();
                    stylesPart.Stylesheet.Save();

                    // Добавляем рабочий лист
                    WorksheetPart worksheetPart = workbookPart.AddNewPart<WorksheetPart>();
                    var sheetData = new SheetData();
                    worksheetPart.Worksheet = new Worksheet(sheetData);
                    // The Sheet entry links the workbook to the worksheet part through its
                    // relationship id. Without it, Excel would not list the sheet.
                    Sheets sheets = workbookPart.Workbook.AppendChild(new Sheets());
                    Sheet sheet = new Sheet()
                    {
                        Id = workbookPart.GetIdOfPart(worksheetPart),
                        SheetId = 1,
                        Name = "DeliveryDetails"
                    };
                    sheets.Append(sheet);

                    // Запись заголовков
                    var properties = typeof(DeliveryDetails).GetProperties();
                    var headerRow = new Row();
                    foreach (var property in properties)
                    {
                        // StyleIndex 1 refers to the second CellFormat in GenerateStylesheet,
                        // which uses font 1, the bold one.
                        Cell headerCell = new Cell
                        {
                            DataType = CellValues.String,
                            CellValue = new CellValue(property.Name),
                            StyleIndex = 1 // Жирный стиль для заголовков
                        };
                        headerRow.AppendChild(headerCell);
                    }
                    sheetData.AppendChild(headerRow);

                    // Запись данных
                    foreach (var delivery in deliveries)
                    {
                        var dataRow = new Row();
                        foreach (var property in properties)
                        {
                            var value = property.GetValue(delivery, null);
                            string cellValueString;

                            // Null becomes an empty cell. An enum is written as its number, so a
                            // member with value 2 becomes "2". Any other value uses ToString,
                            // which follows the current culture for numbers and dates.
                            if (value == null)
                                cellValueString = string.Empty;
                            else if (property.PropertyType.IsEnum)
                            {
                                int numericValue = Convert.ToInt32(value);
                                cellValueString = numericValue.ToString();
                            }
                            else
                                cellValueString = value.ToString();

                            // Специальная обработка признака NO_RETURN
                            if (property.Name == "NO_RETURN")
                            {
                                if (value == null)
                                    cellValueString = string.Empty;
                                else
                                    cellValueString = (bool)value ? "1" : "0";
                            }
                            // Every cell is written as a string, so numeric values are stored as
                            // text. No cell reference is set, so cells fill the row left to right.
                            Cell dataCell = new Cell
                            {
                                DataType = CellValues.String,
                                CellValue = new CellValue(cellValueString)
                            };
                            dataRow.AppendChild(dataCell);
                        }
                        sheetData.AppendChild(dataRow);
                    }

                    // Сохраняем рабочую книгу
                    workbookPart.Workbook.Save();
                }

                return true; // Успешно завершено
            }
            catch (Exception ex)
            {
                return false; // Произошла ошибка
            }
        }

        /// <summary>
        /// The font, fill, border and cell-format lists are indexed from 0. Font 1 and CellFormat 1
        /// are bold, and index 0 is the default used by data cells.
        /// </summary>
        private static Stylesheet GenerateStylesheet()
        {
            return new Stylesheet(
                new Fonts(
                    new Font(), // Обычный шрифт
                    new Font(new Bold()) // Жирный шрифт
                ),
                new Fills(
                    new Fill(new PatternFill() { PatternType = PatternValues.None })
                ),
                new Borders(
                    new Border()
                ),
                new CellFormats(
                    new CellFormat(), // Обычный формат
                    new CellFormat { FontId = 1 } // Жирный формат
                )
            );
        }
    }
}
