/*
 * Caches the measurements of one font, a line height and a table mapping strings to their SizeF,
 * and saves them to or restores them from a line-based text format. WriteToText writes the font's
 * size and boldness, then a brace-enclosed block with the height, a key count and one record per
 * key. LoadFromFile reads name=value lines through ConstPrinterParams.SplitNameValue until a line
 * of just "}". When it meets the key count it hands the same reader to LoadSizesFromFile, which
 * consumes the records and returns. The font name is passed in by the caller; any Font.Name line
 * in the stream is ignored.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.IO;

namespace GALRIRIX.PrintEnvelope
{
    class FontMetrics
	{
        /// <summary>
        /// The font these metrics describe; the loader rebuilds it from the caller's name plus the
        /// stored size and boldness.
        /// </summary>
        internal Font           font;
        internal float          Height;
        /// <summary>
        /// Keys are the measured strings and values are boxed SizeF; LoadFromFile replaces the
        /// whole table when the stream contains a keys line.
        /// </summary>
        internal Hashtable      StringSizes = new Hashtable();

        internal FontMetrics(Font font) 
        {
            this.font     = font;
        }

        /// <summary>
        /// Compares only family, size and bold, so fonts that differ just in italic, underline or
        /// strikeout count as the same.
        /// </summary>
        internal static bool FontsAreTheSame(Font f1, Font f2) 
        {
            bool res=false;

            res = f1.FontFamily.Equals(f2.FontFamily);
            res = res && f1.Size == f2.Size;
            res = res && f1.Bold == f2.Bold;

            return res;
        }


        /// <summary>
        /// Record layout per key: a blank line, key.Length=n, the raw key on its own line, then
        /// Width= and Height=; the stored length lets the loader read keys exactly.
        /// </summary>
        internal void WriteToText(TextWriter writer)
        {
            writer.WriteLine("Font.Name={0}",font.Name);
            writer.WriteLine("Font.Size={0}",font.Size);
            writer.WriteLine("Font.Bold={0}",font.Bold);
            
            writer.WriteLine("{");
            writer.WriteLine("Height={0}",Height);
            
            writer.WriteLine("");
            // Keys are sorted so the same table always produces the same text.
            ArrayList arr = new ArrayList();
            arr.AddRange(StringSizes.Keys);
            arr.Sort();

            writer.WriteLine("keys={0}",arr.Count);
            foreach (string str in arr) 
            {
                writer.WriteLine("");
                SizeF sz = (SizeF)StringSizes[str];
                writer.WriteLine("key.Length={0}",str.Length);
                writer.WriteLine("{0}",str);
                // Format index {1} picks sz.Width; the string argument at index {0} is not
                // printed.
                writer.WriteLine("Width={1}",str, sz.Width );
                writer.WriteLine("Height={1}",str, sz.Height );
            }
            writer.WriteLine("}");
        }

        /// <summary>
        /// Reads from the current reader position up to and including the closing "}"; a missing
        /// Font.Size defaults to 10 and a missing Font.Bold to regular.
        /// </summary>
        static internal FontMetrics LoadFromFile(string name, StreamReader reader) 
        {
            float height=0;
            string line;
            string varname="";
            string varvalue="";
            bool Font_Bold=false;
            float Font_Size=10;
            Hashtable StringSizes=null;
            
            while ( null != (line = reader.ReadLine()) ) 
            {
                if (line.Trim() == "}")  
                {
                    break;
                } 
                // Lines SplitNameValue cannot split, and names not listed in the switch, are
                // skipped.
                if (line.Trim()!="" && ConstPrinterParams.SplitNameValue(line, ref varname, ref varvalue)) 
                { 
                    switch (varname) 
                    {
                        case "Font.Bold":
                            Font_Bold = bool.Parse(varvalue);
                            break;
                        case "Font.Size":
                            Font_Size = float.Parse(varvalue);
                            break;

                        case "Height":
                            height    = float.Parse(varvalue);
                            break;
                        case "keys":
                            // The nested loader consumes the records but not the "}", so this loop
                            // then reads that line and stops.
                            StringSizes = LoadSizesFromFile(reader, int.Parse(varvalue));
                            break;
                    }
                }
            }
            FontStyle style = Font_Bold ? FontStyle.Bold:FontStyle.Regular;
            Font f = new Font(name, Font_Size, style );
            FontMetrics fm = new FontMetrics(f);
            fm.Height = height;
            // Without a keys line the FontMetrics keeps the empty table created by its field
            // initializer.
            if (StringSizes != null)
            {
                fm.StringSizes = StringSizes;
            }
            return fm;
        }
        /// <summary>
        /// Reads records until `keys` keys and the last key's Height line have been seen; a later
        /// duplicate key overwrites the earlier entry. With keys 2 the order is: key.Length
        /// (read=1, key A), Width, Height, then key.Length (store A, read=2, key B), Width, Height,
        /// then break, and B is stored after the loop.
        /// </summary>
        static internal Hashtable LoadSizesFromFile(StreamReader reader, int keys)
        {
            Hashtable res = new Hashtable();
            // With zero keys nothing is read, so the caller's loop sees the following lines
            // itself.
            if (keys==0)
            {
                return res;
            }

            string line;
            string varname="";
            string varvalue="";
            string str="";
            float width=0;
            float height=0;
            int read=0;
            while ( null != (line = reader.ReadLine()) )
            {
                if (line.Trim()!="" && ConstPrinterParams.SplitNameValue(line, ref varname, ref varvalue)) 
                {
                    switch (varname) 
                    {
                        case "Width":
                            width = float.Parse(varvalue);
                            break;
                        case "Height":
                            height = float.Parse(varvalue);
                            break;
                        case "key.Length":
                            // A new key.Length line closes the previous record, so each entry is
                            // stored only when the next key starts or after the loop.
                            if (read>0)
                            {
                                res[str] = new SizeF(width,height);
                            }
                            read++;
                            // Values are reset per record, so a record with no Width or Height
                            // line stores 0 for it.
                            width = 0;
                            height = 0;

                            int keylen = int.Parse(varvalue);
                            char[] chars = new char[keylen];
                            // Reads exactly keylen characters straight from the stream, so a key
                            // may contain "=" or braces; the line break after the key comes back
                            // later as an empty line and is skipped.
                            reader.Read(chars, 0, keylen);
                            str="";
                            foreach (char ch in chars)
                            {
                                str += ch;
                            }
                            break;
                    }
                }

                // Stops once the last entry's key and its Height line have been read.
                // The last entry is stored after the loop.
                if (read>=keys && line.Trim()!="" && varname=="Height")
                {
                    break;
                }
            }
            if (read>0)
            {
                res[str] = new SizeF(width,height);
            }
            return res;
        }
	}
}
