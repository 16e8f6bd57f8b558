/*
 * Converts between sequences of DeliveryDetails and a one-sheet .xlsx workbook through the Open
 * XML SDK, using reflection to map columns to the type's public properties. Export writes a bold
 * header row of property names, then one row of string cells per item. Import finds the first row
 * whose cells name properties and records which column letter maps to which property. It then
 * turns each later row into an object. Columns are matched by header text, and the export writes
 * booleans as 0/1 and enums as integers, the forms the import parsers accept, so an exported file
 * can be read back.
 */
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;

namespace MIRENOR.API.Service
{
    public class ExcelService
    {
        /// <summary>
        /// Any existing file at filePath is replaced. Each property of DeliveryDetails becomes a
        /// column, and every cell is typed as a string, so numbers and dates reach Excel as text.
        /// </summary>
        public static void ExportDeliveryDetailsToExcelSafe(IEnumerable<DeliveryDetails> deliveries, String filePath)
        {
            try
            {
                if (System.IO.File.Exists(filePath))
                {
                    System.IO.File.Delete(filePath);
                }

                using (var spreadsheetDocument = SpreadsheetDocument.Create(filePath, SpreadsheetDocumentType.Workbook))
                {
                    var workbookpart = spreadsheetDocument.AddWorkbookPart();
                    workbookpart.Workbook = new Workbook();

                    // The stylesheet has to define StyleIndex 1, which the header cells refer to;
                    // GenerateStylesheet makes index 1 the bold format.
                    var workbookStylesPart = workbookpart.AddNewPart<WorkbookStylesPart>();
                    workbookStylesPart.Stylesheet = GenerateStylesheet();
                    workbookStylesPart.Stylesheet.Save();

                    var worksheetPart = workbookpart.AddNewPart<WorksheetPart>();
                    var sheetData = new SheetData();
                    worksheetPart.Worksheet = new Worksheet(sheetData);

                    // The Sheets entry ties the workbook to the worksheet part through its
                    // relationship id; without it the workbook would list no sheet.
                    var sheets = spreadsheetDocument.WorkbookPart.Workbook.AppendChild(new Sheets());

                    var sheet = new Sheet()
                    {
                        Id = spreadsheetDocument.WorkbookPart.GetIdOfPart(worksheetPart),
                        SheetId = 1,
                        Name = "DeliveryDetails"
                    };
                    sheets.Append(sheet);

                    // The same property array drives both the header and the data loops, so each
                    // value lands under its own header.
                    var deliveryDetailsProps = typeof(DeliveryDetails).GetProperties();

                    var headerRow = new Row();
                    foreach (var prop in deliveryDetailsProps)
                    {
                        // StyleIndex 1 selects the second CellFormat, which points at bold font 1.
                        Cell cell = new Cell()
                        {
                            DataType = CellValues.String,
                            CellValue = new CellValue(prop.Name),
                            StyleIndex = 1
                        };

                        headerRow.AppendChild(cell);
                    }

                    sheetData.AppendChild(headerRow);

                    foreach (var delivery in deliveries)
                    {
                        var dataRow = new Row();

                        foreach (var prop in deliveryDetailsProps)
                        {
                            var value = prop.GetValue(delivery, null);

                            String cellStringValue;
                            // Null values become empty cells, and enums are written as their
                            // integer value, e.g. a member whose value is 2 becomes "2", which
                            // ParseEnumFromString reads back.
                            if (value == null)
                            {
                                cellStringValue = String.Empty;
                            }
                            else if (prop.PropertyType.IsEnum)
                            {
                                cellStringValue = Convert.ToInt32(value).ToString();
                            }
                            else
                            {
                                cellStringValue = value.ToString();
                            }

                            // These two columns are written as "0"/"1" instead of ToString's
                            // "True"/"False"; a null or non-Boolean value gives an empty cell.
                            if (prop.Name == nameof(DeliveryDetails.NO_RETURN) || prop.Name == nameof(DeliveryDetails.WOMAILRANK))
                            {
                                cellStringValue = BoolToCellString(value);
                            }

                            // With no StyleIndex, data cells use the default format 0.
                            Cell cell = new Cell()
                            {
                                DataType = CellValues.String,
                                CellValue = new CellValue(cellStringValue)
                            };

                            dataRow.AppendChild(cell);
                        }

                        sheetData.AppendChild(dataRow);
                    }

                    workbookpart.Workbook.Save();
                }
            }
            catch (Exception ex)
            {
                // Any failure, including deleting the old file or reading a property, is rethrown
                // as ApplicationException with the original as the inner exception.
                throw new ApplicationException("Произошла ошибка при создании документа Excel со списком файлов для отправки на Почту России.", ex);
            }
        }

        /// <summary>
        /// Returns "1" for true, "0" for false, and an empty string for null or any non-Boolean
        /// value; ParseBoolFromString accepts this 0/1 form.
        /// </summary>
        private static String BoolToCellString(Object value)
        {
            if (value == null || !(value is Boolean boolValue))
            {
                return String.Empty;
            }

            if (!boolValue)
            {
                return "0";
            }
            else
            {
                return "1";
            }
        }

        /// <summary>
        /// Only cell format 1 is referenced by the export, for header cells; the fill and border
        /// collections each hold a single default entry.
        /// </summary>
        private static Stylesheet GenerateStylesheet()
        {
            OpenXmlElement[] ele = new OpenXmlElement[]
            {
            new Fonts(
                new Font(), // Default font
                new Font(new Bold())), // Bold font

            new Fills(new Fill(new PatternFill { PatternType = PatternValues.None })),
            new Borders(new Border()),
            new CellFormats(
                new CellFormat(), // Default cell
                new CellFormat { FontId = 1 }) // Bold cell

       };

            return new Stylesheet(ele);
        }

        /// <summary>
        /// Iterator method: nothing is opened until the caller starts enumerating, and the document
        /// stays open until enumeration ends or is disposed. Parse errors also surface during
        /// enumeration, not at the call.
        /// </summary>
        public static IEnumerable<DeliveryDetails> ReadDeliveryDetailsFromExcel(String filePath)
        {
            using (SpreadsheetDocument document = SpreadsheetDocument.Open(filePath, false))
            {
                WorkbookPart workBookPart = document.WorkbookPart;

                _ = workBookPart.Workbook;

                IEnumerable<WorksheetPart> worksheetParts = workBookPart.WorksheetParts;
                // Maps a column letter such as "C" to the property named in that column's header
                // cell. Two columns naming the same property both map to it, and the rightmost
                // one's value ends up in the object.
                var propsByCellIndex = new Dictionary<String, PropertyInfo>();
                SheetData sheetDataFiles = null;
                // Counts rows up to and including the header, which are skipped later. For
                // example, two unmatched rows raise it from 1 to 3, the third row matches, and
                // Skip(3) starts at the fourth row.
                UInt32 propRow = 1;

                foreach (WorksheetPart sheetPart in worksheetParts)
                {
                    // Once a header row is found, later worksheets are not scanned, so only the
                    // first sheet that has one is read.
                    if (sheetDataFiles != null)
                    {
                        break;
                    }

                    IEnumerable<SheetData> sheetsDataByProps = sheetPart.Worksheet.Elements<SheetData>();

                    foreach (SheetData sheetDataByProps in sheetsDataByProps)
                    {
                        IEnumerable<Row> rowsByProps = sheetDataByProps.Elements<Row>();

                        foreach (Row rowByProps in rowsByProps)
                        {
                            Byte indexCell = 0;
                            IEnumerable<Cell> cellsByProps = rowByProps.Elements<Cell>();

                            foreach (Cell cellByProp in cellsByProps)
                            {
                                // Header matching is exact and case-sensitive against property
                                // names, after trimming.
                                var cellProp = ReadCellValue(workBookPart, cellByProp) ?? "";
                                cellProp = cellProp.Trim();

                                if (!String.IsNullOrEmpty(cellProp))
                                {
                                    // Uses the letter from the cell reference, or one derived from
                                    // the cell's position when the reference is absent. Data rows
                                    // are keyed the same way.
                                    String cellLetterId = GetCellLetterIdByCellOrIndex(cellByProp, indexCell);
                                    var propName = typeof(DeliveryDetails).GetProperty(cellProp);

                                    if (propName != null && !propsByCellIndex.ContainsKey(cellLetterId))
                                    {
                                        propsByCellIndex.Add(cellLetterId, propName);
                                    }
                                }

                                indexCell++;
                            }

                            // The first row with at least one matching property name becomes the
                            // header; earlier rows with no matching text are treated as preamble.
                            if (propsByCellIndex.Any())
                            {
                                sheetDataFiles = sheetDataByProps;
                                break;
                            }

                            propRow++;
                        }
                    }
                }

                if (sheetDataFiles != null)
                {
                    // Elements<Row>() counts only the rows present in the XML, so Skip uses the
                    // same count as the header scan, not the sheet's row numbers.
                    IEnumerable<Row> rowsFiles = sheetDataFiles.Elements<Row>().Skip((Int32)propRow);

                    foreach (Row rowFiles in rowsFiles)
                    {
                        // Each remaining row becomes one object, even a row with no mapped cells,
                        // which then carries only defaults.
                        yield return LoadDataFromExcelRow(rowFiles, workBookPart, propsByCellIndex);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the cell's text as stored, or an empty string when the cell is null or its value
        /// cannot be resolved.
        /// </summary>
        private static String ReadCellValue(WorkbookPart workBookPart, Cell cell)
        {
            if (cell == null)
            {
                return String.Empty;
            }

            // Numbers are usually stored with no DataType, so untyped and String cells both return
            // the raw CellValue text, e.g. "42" or "3.5".
            if (cell.DataType == null || cell.DataType.Value == CellValues.String)
            {
                if (cell.CellValue != null && cell.CellValue.Text != null)
                {
                    return cell.CellValue.Text;
                }
                else
                {
                    return cell.InnerText ?? String.Empty;
                }
            }

            switch (cell.DataType.Value)
            {
                // A shared-string cell holds an index into the workbook's shared string table;
                // e.g. "4" returns the text of the fifth entry. A missing table or a non-numeric
                // index gives an empty string.
                case CellValues.SharedString:
                    String innerText = cell.InnerText;

                    SharedStringTablePart sharedStringPart = workBookPart.GetPartsOfType<SharedStringTablePart>().FirstOrDefault();
                    if (sharedStringPart != null)
                    {
                        if (Int32.TryParse(innerText, out Int32 sharedStringId))
                        {
                            return sharedStringPart.SharedStringTable.ElementAt(sharedStringId).InnerText;
                        }
                    }

                    return String.Empty;

                // Boolean cells store "1" or "0", which ParseBoolFromString accepts; numbers are
                // returned unformatted.
                case CellValues.Boolean:
                case CellValues.Number:
                    return cell.InnerText ?? String.Empty;

                // Other types, such as inline strings, dates and errors, give an empty string.
                default:
                    return String.Empty;
            }
        }

        /// <summary>
        /// Builds one object from a data row. String properties start as empty strings, so unmapped
        /// columns never leave null text. Each cell whose column letter is in the map is then
        /// trimmed and assigned to its property. Cells in unmapped columns are ignored, as are
        /// mapped properties with no branch below.
        /// </summary>
        private static DeliveryDetails LoadDataFromExcelRow(Row row, WorkbookPart workBookPart, Dictionary<String, PropertyInfo> propsByCellIndex)
        {
            DeliveryDetails deliveryDetails = (DeliveryDetails)Activator.CreateInstance(typeof(DeliveryDetails));

            foreach (var prop in typeof(DeliveryDetails).GetProperties())
            {
                if (prop.PropertyType.Equals(typeof(String)))
                {
                    prop.SetValue(deliveryDetails, String.Empty);
                }
            }

            Byte indexCell = 0;
            foreach (Cell cell in row.Elements<Cell>())
            {
                String cellLetterId = GetCellLetterIdByCellOrIndex(cell, indexCell);

                if (propsByCellIndex.ContainsKey(cellLetterId))
                {
                    var textValue = ReadCellValue(workBookPart, cell);
                    textValue = textValue.Trim();
                    var prop = propsByCellIndex[cellLetterId];

                    // Text branches clip to a fixed maximum length through GetString; the two
                    // address lines are taken untruncated, and enum and boolean columns go through
                    // their parsers.
                    if (prop.Name == nameof(DeliveryDetails.FILE_NAME))
                    {
                        deliveryDetails.FILE_NAME = GetString(textValue, 255);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.ADDRESSLINE_TO))
                    {
                        deliveryDetails.ADDRESSLINE_TO = textValue;
                    }
                    else if (prop.Name == nameof(DeliveryDetails.RECIPIENT_TYPE))
                    {
                        deliveryDetails.RECIPIENT_TYPE = ParseEnumFromString<RecipientType>(textValue, prop);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.RECIPIENT))
                    {
                        deliveryDetails.RECIPIENT = GetString(textValue, 147);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.SNILS))
                    {
                        deliveryDetails.SNILS = GetString(textValue, 11);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.INN))
                    {
                        deliveryDetails.INN = GetString(textValue, 12);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.KPP))
                    {
                        deliveryDetails.KPP = GetString(textValue, 9);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.LETTER_REG_NUMBER))
                    {
                        deliveryDetails.LETTER_REG_NUMBER = GetString(textValue, 30);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.LETTER_TITLE))
                    {
                        deliveryDetails.LETTER_TITLE = GetString(textValue, 200);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.MAILCATEGORY))
                    {
                        deliveryDetails.MAILCATEGORY = ParseEnumFromString<MailCategory>(textValue, prop);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.ADDRESSLINE_RETURN))
                    {
                        deliveryDetails.ADDRESSLINE_RETURN = textValue;
                    }
                    else if (prop.Name == nameof(DeliveryDetails.WOMAILRANK))
                    {
                        // Throws ArgumentException for text other than 0, 1, true or false, which
                        // ends the caller's enumeration.
                        deliveryDetails.WOMAILRANK = ParseBoolFromString(textValue);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.ADDITIONAL_INFO))
                    {
                        deliveryDetails.ADDITIONAL_INFO = GetString(textValue, 30);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.LETTER_COMMENT))
                    {
                        deliveryDetails.LETTER_COMMENT = GetString(textValue, 200);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.NOTIFICATIONTYPE))
                    {
                        deliveryDetails.NOTIFICATIONTYPE = GetString(textValue, 1);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.SENDERCOMMENT))
                    {
                        deliveryDetails.SENDERCOMMENT = GetString(textValue, 30);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.NO_RETURN))
                    {
                        deliveryDetails.NO_RETURN = ParseBoolFromString(textValue);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.M4D_REFERENCE))
                    {
                        deliveryDetails.M4D_REFERENCE = GetString(textValue, 500);
                    }
                    else if (prop.Name == nameof(DeliveryDetails.M4D_INFO))
                    {
                        deliveryDetails.M4D_INFO = GetString(textValue, 500);
                    }
                }

                // The counter advances for every cell, matched or not, so the fallback letter
                // reflects the cell's position among the row's cell elements.
                indexCell++;
            }
            return deliveryDetails;
        }

        /// <summary>
        /// Prefers the column part of the cell's reference, and falls back to a letter computed
        /// from position when the reference is absent or starts with a digit.
        /// </summary>
        private static String GetCellLetterIdByCellOrIndex(Cell cell, Byte index)
        {
            String letterId = GetCellLetterId(cell);
            if (String.IsNullOrEmpty(letterId))
            {
                letterId = GetCellLetterId(index);
            }
            return letterId;
        }

        /// <summary>
        /// Collects the characters before the first digit, so "AB12" gives "AB" and "C7" gives "C".
        /// </summary>
        private static String GetCellLetterId(Cell cell)
        {
            if (cell == null || cell.CellReference == null)
            {
                return String.Empty;
            }

            StringBuilder letterBuilder = new StringBuilder();
            String cellName = cell.CellReference.InnerText;

            for (Int32 i = 0; i < cellName.Length; i++)
            {
                Char cellNameChar = cellName[i];

                if (Char.IsDigit(cellNameChar))
                {
                    break;
                }

                letterBuilder.Append(cellNameChar);
            }

            return letterBuilder.ToString();
        }

        /// <summary>
        /// Maps a zero-based position to one letter by adding it to 65, the code of 'A', so 0 gives
        /// "A" and 2 gives "C". On a little-endian platform the first byte from BitConverter is the
        /// low byte.
        /// </summary>
        private static String GetCellLetterId(Byte index)
        {
            Char indexChar = (Char)BitConverter.GetBytes(65 + index)[0];
            return indexChar.ToString();
        }

        /// <summary>
        /// Returns an empty string for null or empty input, and otherwise keeps at most maxLength
        /// leading characters; e.g. a 13-character INN with limit 12 keeps its first 12.
        /// </summary>
        private static String GetString(String value, Int32 maxLength)
        {
            if (!String.IsNullOrEmpty(value))
            {
                if (value.Length > maxLength)
                {
                    return value.Substring(0, maxLength);
                }
                return value;
            }
            return String.Empty;
        }

        /// <summary>
        /// Accepts "0" and "1", plus "true" and "false" in any case; blank text means false and any
        /// other text throws.
        /// </summary>
        private static Boolean ParseBoolFromString(String textValue)
        {
            if (String.IsNullOrWhiteSpace(textValue))
            {
                return false;
            }

            if (textValue.Trim() == "0")
            {
                return false;
            }

            if (textValue.Trim() == "1")
            {
                return true;
            }

            if (textValue.Trim().ToUpper() == Boolean.FalseString.ToUpper())
            {
                return false;
            }

            if (textValue.Trim().ToUpper() == Boolean.TrueString.ToUpper())
            {
                return true;
            }

            throw new ArgumentException($"Не удаётся привести значение {textValue} к типу bool.");
        }

        /// <summary>
        /// Parses the text as a number of the enum's underlying type and converts it to T; e.g. "2"
        /// gives the value 2. Empty or unparsable text and a failed conversion all give default(T),
        /// the zero value.
        /// </summary>
        private static T ParseEnumFromString<T>(String value, PropertyInfo prop) where T : struct
        {
            if (!typeof(T).IsEnum)
            {
                throw new ArgumentException($"Переданный тип не является перечислением.");
            }

            // The numeric type comes from the property, so parsing follows that enum's underlying
            // type, e.g. Int32 for an enum declared without one.
            Type underlyingType = prop.PropertyType.GetEnumUnderlyingType();

            Object valueByTextValue = ParseValueOrNull(value, underlyingType);

            if (valueByTextValue != null)
            {
                try
                {
                    return (T)Enum.ToObject(typeof(T), valueByTextValue);
                }
                catch (Exception)
                {
                    //Была попытка привести значение к типу через явное приведение, но
                    //у некоторых Enum вылетала ошибка "Недопустимое значение перечисления".
                    //Поэтому был добавлен код, который не учитывает подобный случай
                }
            }

            return default(T);
        }

        /// <summary>
        /// Finds a public static method named Parse on valueType and calls it with the text as its
        /// only argument. Empty text gives null, and any exception from the call, such as a format
        /// or overflow error, is swallowed and also gives null.
        /// </summary>
        private static Object ParseValueOrNull(String textValue, Type valueType)
        {
            // FirstOrDefault takes whichever Parse overload reflection lists first; a type with no
            // Parse at all raises NotSupportedException instead.
            MethodInfo parseMethod = valueType
                .GetMethods(BindingFlags.Static | BindingFlags.Public)
                .FirstOrDefault(m => m.Name == nameof(Int32.Parse));

            if (parseMethod == null)
            {
                throw new NotSupportedException("Заданный тип не поддерживает метод Parse.");
            }

            try
            {
                if (!String.IsNullOrEmpty(textValue))
                {
                    return parseMethod.Invoke(valueType, new Object[] { textValue });
                }
                else
                {
                    return null;
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
