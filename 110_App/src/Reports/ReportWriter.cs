/*
 * Static helpers that build the pieces of a printed report. SaveChartImage picks a ChartRenderer
 * overload from its flags and encodes the bitmap as PNG in memory. It then writes the PNG to a
 * file whose name combines a tag, the clock's ticks and the shared ImageCounter, and returns only
 * that file name. AppendTable, AppendSection and AppendPercentRow append markup assembled from
 * StringTable fragments to a caller's StringBuilder. FormatValue returns a single cell string for
 * the caller to append.
 */
using AmaCore;
using App.Resources;
using System;
using System.IO;

namespace Reports
{
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// Высчитывание переменных входящих в печатную форму
    /// </summary>
    internal static class ReportWriter
    {
        /// <summary>
        /// Lives for the whole process and is raised once per saved image. Two images with the same
        /// tag and the same tick value still get different file names.
        /// </summary>
        internal static ulong ImageCounter = 0;

        /// <summary>
        /// Сформировать изображение-таблицу для печатной формы
        /// </summary>
        /// <param name="pdwi">Данные собранные для получения изображения</param>
        /// <param name="pstrPathToImageFile">Каталог куда будет записан образ таблицы</param>
        /// <returns>Имя файла в каталоге картинок</returns>
        public static string SaveChartImage(
            string pstrToSaveString
            , object pdwi
            , string pstrPathToImageFile
            , string FileNameForTag
            , bool pfIsRangeCellsTable = false
            , bool pfIsList = false
            , bool pfIsText = false
            , bool pfIsCentre = true
            , bool pfBigText = false
            )
        {

            // The font's point size is the configured ZoomPercent value itself, and the font is
            // always bold.
            System.Drawing.Font drawFontLocal =
                new System.Drawing.Font(
                    AppConfig.k().PreviewFontName,
                    Convert.ToSingle(AppConfig.k().ZoomPercent),
                    System.Drawing.FontStyle.Bold,
                    System.Drawing.GraphicsUnit.Point,
                    ((byte)(204)));

            System.Drawing.Bitmap objBitmap;

            // The flags are checked in a fixed order: text, then big text, then range table, then
            // list, then the default. The first true flag wins. pdwi must have the type cast in
            // the chosen branch, or an InvalidCastException is thrown. The text image is 640×240,
            // and every other image is 640×480.
            if (pfIsText)
            {
                objBitmap = ChartRenderer.A(640, 240, pstrToSaveString, drawFontLocal, (NamedValueCollection)pdwi, StringTable.ao(), false);
            }
            else if (pfBigText)
            {
                objBitmap = ChartRenderer.RenderScatterChartWithTitle(640, 480, pstrToSaveString, drawFontLocal, (Bracket)pdwi);
            }
            else
            if (pfIsRangeCellsTable)
            {
                objBitmap = ChartRenderer.A(640, 480, pstrToSaveString, drawFontLocal, (DatedValueCollection)pdwi, StringTable.Cao());
            }
            else if (pfIsList)
            {
                objBitmap = ChartRenderer.A(640, 480, pstrToSaveString, drawFontLocal, (DatedValueCollection)pdwi, StringTable.bNp());
            }
            else
            {
                objBitmap = ChartRenderer.A(640, 480, pstrToSaveString, drawFontLocal, (DatedValueCollection)pdwi, StringTable.CaP());
            }

            MemoryStream objMSObjectImageTableToByteArray = new MemoryStream();

            try
            {
                objBitmap.Save(objMSObjectImageTableToByteArray,

                    System.Drawing.Imaging.ImageFormat.Png
                    )
                  ;

                objMSObjectImageTableToByteArray.Flush();
                // The counter is raised before the name is built, so the first image of a process
                // uses 1.
                ImageCounter = Convert.ToUInt64(ImageCounter + 1);
                string newFileName = string.Format(StringTable.Cap(), FileNameForTag, ReportBase.TimeSource.A().Ticks, ImageCounter);
                FileStream fs = new FileStream(Path.Combine(pstrPathToImageFile, newFileName), FileMode.OpenOrCreate);

                try
                {
                    // FileStream.Write takes an int count, so a PNG of int.MaxValue bytes or more
                    // is refused rather than truncated by the cast.
                    if (objMSObjectImageTableToByteArray.Length >= int.MaxValue) throw new Exception(StringTable.CaQ());
                    // GetBuffer can return more bytes than were written, so Length limits the
                    // count to the encoded PNG.
                    fs.Write(objMSObjectImageTableToByteArray.GetBuffer(), 0, (int)(objMSObjectImageTableToByteArray.Length));
                }
                finally
                {
                    fs.Close();
                }
                // Only the file name is returned, not the path. Both finally blocks close their
                // streams before the caller receives it.
                return newFileName;

            }
            finally
            {

                objMSObjectImageTableToByteArray.Close();
            }
        }
     
        public static void AppendTable(
            ref System.Text.StringBuilder pobjTableTag
            , DatedValueCollection COMTypeWall
            , bool pfIsPercent=false
            , bool pfBool = false
            )
        {
            // Both lists receive one entry per group of up to six items, so they end up the same
            // length and are interleaved at the end.
            System.Collections.ArrayList objTempListITD = new System.Collections.ArrayList();
            System.Collections.ArrayList objTempListValue = new System.Collections.ArrayList();

           

            string lstrTempITDs = StringTable.ao();
            int i = 0;

           {
                lstrTempITDs = StringTable.Caq();
                for (i = 0; i <= COMTypeWall.Count - 1; ++i)
                {
                    // Every sixth item closes a row. Example with 8 items: the header row closes
                    // at i = 5 and the loop ends with i = 8.
                    if (((i + 1) % 6 == 0))
                    {
                        lstrTempITDs = lstrTempITDs + StringTable.CaR() + COMTypeWall.A(i).A.ToString(StringTable.Car()) + StringTable.CaS();

                        objTempListITD.Add(lstrTempITDs);
                        lstrTempITDs = StringTable.Caq();
                    }
                    else
                    {
                        lstrTempITDs = lstrTempITDs + StringTable.CaR() + COMTypeWall.A(i).A.ToString(StringTable.Car()) + StringTable.BoV();
                    }
                }
                // Continuing the example, 8 % 6 = 2 items are left over. A full row already
                // exists, so Cas + "5" + CaT is added (7 - 2 = 5) before the row is closed with
                // Cat. A list shorter than six items gets only Cat. A count that is a multiple of
                // six adds nothing here.
                if ((i % 6 != 0))
                {
                    if ((objTempListITD.Count > 0))
                    {
                        lstrTempITDs = lstrTempITDs + StringTable.Cas() + Conversions.ToString(7 - i % 6) + StringTable.CaT();
                    }
                    lstrTempITDs = lstrTempITDs + StringTable.Cat();
                    objTempListITD.Add(lstrTempITDs);
                }

                i = 0;
                // Only the first value row starts with CaU; each later value row starts with CaV.
                lstrTempITDs = StringTable.CaU();
                for (i = 0; i <= COMTypeWall.Count - 1; ++i)
                {
                    double l_ToDoubleITDvalue = COMTypeWall.A(i).abdc;
                    if (pfIsPercent)
                        l_ToDoubleITDvalue = l_ToDoubleITDvalue * 100;


                    string strl_ToDoubleITDvalue;

                    // With pfBool set, zero and negative values are shown as CW instead of as a
                    // number.
                    if (pfBool)
                    {
                        if (l_ToDoubleITDvalue>0)
                        {
                            strl_ToDoubleITDvalue = l_ToDoubleITDvalue.ToString();
                        }
                        else
                        {
                            strl_ToDoubleITDvalue = StringTable.CW();
                        }
                    }
                    else
                    {
                        strl_ToDoubleITDvalue = l_ToDoubleITDvalue.ToString();
                    }


                   


                    // The percent suffix is skipped only when the text equals CW, which is the
                    // text pfBool substitutes. The comparison is a binary string compare.
                    if (pfIsPercent && (Operators.CompareString(strl_ToDoubleITDvalue, StringTable.CW(), false) != 0))
                    {
                        strl_ToDoubleITDvalue = strl_ToDoubleITDvalue + StringTable.CachedString950();
                    }

                    if (((i + 1) % 6 == 0))
                    {
                        lstrTempITDs = lstrTempITDs + StringTable.Cau() + strl_ToDoubleITDvalue + StringTable.CaS();
                        objTempListValue.Add(lstrTempITDs);
                        lstrTempITDs = StringTable.CaV();
                    }
                    else
                    {

                        lstrTempITDs = lstrTempITDs + StringTable.Cau() + strl_ToDoubleITDvalue + StringTable.BoV();
                    }
                }

                if ((i % 6 != 0))
                {
                    if ((objTempListValue.Count > 0))
                    {
                        lstrTempITDs = lstrTempITDs + StringTable.Cas() + Conversions.ToString(7 - i % 6) + StringTable.CaT();
                    }
                    lstrTempITDs = lstrTempITDs + StringTable.Cat();
                    objTempListValue.Add(lstrTempITDs);
                }
            }
            pobjTableTag.Append(StringTable.bnt());
            int z = objTempListITD.Count;
            // Header row x is appended before value row x. With 8 items the order is header 1,
            // values 1, header 2, values 2. An empty collection produces just bnt followed by BoZ.
            for (int x = 0; x <= z - 1; x++)
            {
                pobjTableTag.Append(objTempListITD[x]);
                pobjTableTag.Append(objTempListValue[x]);
            }
            pobjTableTag.Append(StringTable.BoZ());
        }

        public static void AppendSection(string pstrTitleList, ref System.Text.StringBuilder pstrbTableTag, ref System.Collections.ArrayList pobjlstrFields, ref System.Collections.ArrayList pobjlstrTRs)
        {
            int i = 0;
            string objstrTableTag = StringTable.ao();
            pstrbTableTag.Append(StringTable.BoU());
            pstrbTableTag.Append(StringTable.BPC() + pstrTitleList + StringTable.Cav());
            foreach (object objCurrentitem in pobjlstrFields)
            {
                string vCurrentitem = Conversions.ToString(objCurrentitem);
                // Only the first field has CaW replaced by Caw.
                if ((i == 0))
                {
                    objstrTableTag = objstrTableTag + vCurrentitem.Replace(StringTable.CaW(), StringTable.Caw());
                }
                else
                {
                    objstrTableTag = objstrTableTag + vCurrentitem;
                }
                objstrTableTag = objstrTableTag + Conversions.ToString(pobjlstrTRs[i]);
                i = checked(i + 1);
            }
            pstrbTableTag.Append(objstrTableTag + StringTable.CaX());
        }

        public static void AppendPercentRow(System.Text.StringBuilder pstrbTableTag, string pstrTitle, double pintAP, double pintCP, double pintIntensivnostPoProektu, bool pblnDebugOnly = false)
        {
            pstrbTableTag.Append(StringTable.BoU());
            pstrbTableTag.Append(StringTable.BPC() + pstrTitle + StringTable.BoV());
            pstrbTableTag.Append(StringTable.BPC() + CommonHelpers.DoubleToText(pintAP) + StringTable.BoV());
            if (pblnDebugOnly)
            {
                pstrbTableTag.Append(StringTable.Cax());
            }
            else
            {
                // Math.Round uses round-half-to-even here. Adding double.Epsilon does not change a
                // nonzero denominator. A zero CP gives 0 when AP is also 0, and ±Infinity
                // otherwise. Example: AP = 25, CP = 200 gives 12.5.
                pstrbTableTag.Append(StringTable.BPC() + CommonHelpers.DoubleToText(Math.Round(pintAP / (pintCP + double.Epsilon) * 100d, 2)) + StringTable.CaY());
            }
            // This cell is appended regardless of pblnDebugOnly, and no row-closing string is
            // added afterwards.
            pstrbTableTag.Append(StringTable.BPC() + CommonHelpers.DoubleToText(Math.Round(pintAP / (pintIntensivnostPoProektu + double.Epsilon) * 100d, 2)) + StringTable.CaY());
        }

        /// <summary>
        /// The default pdblPercent of -1 means no percent part. For example, FormatValue(3.14159,
        /// true, 50) gives Cay + "3.14" + VK + "50" + aB + BoV + Cat, with numbers written in the
        /// current culture's format.
        /// </summary>
        public static string FormatValue(double pdblValue, bool pfCloseRow = false, double pdblPercent = -1d)
        {
            string strCellStart = StringTable.Cay();
            double dblRounded = Math.Round(pdblValue, 2);
            string strResult = strCellStart + dblRounded.ToString();
            if (pdblPercent >= 0d)
            {
                strResult = strResult + StringTable.VK() + pdblPercent.ToString() + StringTable.aB();
            }
            strResult = strResult + StringTable.BoV();
            if (pfCloseRow)
            {
                strResult = strResult + StringTable.Cat();
            }
            return strResult;
        }
    }
}
