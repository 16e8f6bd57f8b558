/*
 * Splits an address into named string parts and builds a short text from its title, block, flat
 * and postcode. The parts are set directly or copied from a dictionary whose keys come from
 * StringTable. Format takes the value of Block, Flat and Postcode in turn and finds the nearest
 * non-empty part before each one in a fixed order. When Separator holds text, Format cuts the
 * matching span out of that text. Otherwise it joins the trimmed value after a StringTable text.
 * The result is trimmed of spaces and commas at both ends.
 */
namespace App.Calendar2
{
    using App.Resources;

    public class AddressRecord
    {
        /// <summary>
        /// Every field starts as an empty string, so Format's IsNullOrEmpty checks treat unset
        /// parts as absent.
        /// </summary>
        public string Region = string.Empty;
        public string Settlement = string.Empty;
        public string City = string.Empty;
        public string Street = string.Empty;
        public string House = string.Empty;
        public string Title = string.Empty;
        public string Block = string.Empty;
        public string Postcode = string.Empty;
        public string Flat = string.Empty;
        /// <summary>
        /// Format does not use Separator as a delimiter: it is the whole source text that
        /// ExtractBetween searches, and when it is empty, parts are joined with
        /// StringTable.LocalText487() instead.
        /// </summary>
        public string Separator = string.Empty;
        public AddressRecord() { }

        /// <summary>
        /// A field is overwritten only when its key is present, so missing keys leave the
        /// empty-string default; a present key with a null value stores null. A null dictionary
        /// throws NullReferenceException on the first ContainsKey.
        /// </summary>
        public AddressRecord(System.Collections.Generic.Dictionary<string, string> values)
        {
            if (values.ContainsKey(StringTable.bEO()))
            {
                values.TryGetValue(StringTable.bEO(), out Region);
            }
            if (values.ContainsKey(StringTable.bEo()))
            {
                values.TryGetValue(StringTable.bEo(), out City);
            }
            if (values.ContainsKey(StringTable.bEP()))
            {
                values.TryGetValue(StringTable.bEP(), out Settlement);
            }
            if (values.ContainsKey(StringTable.BpI()))
            {
                values.TryGetValue(StringTable.BpI(), out Street);
            }
            if (values.ContainsKey(StringTable.aci()))
            {
                values.TryGetValue(StringTable.aci(), out House);
            }
            if (values.ContainsKey(StringTable.bEp()))
            {
                values.TryGetValue(StringTable.bEp(), out Title);
            }
            if (values.ContainsKey(StringTable.bEQ()))
            {
                values.TryGetValue(StringTable.bEQ(), out Block);
            }
            if (values.ContainsKey(StringTable.bEq()))
            {
                values.TryGetValue(StringTable.bEq(), out Postcode);
            }
            if (values.ContainsKey(StringTable.bER()))
            {
                values.TryGetValue(StringTable.bER(), out Flat);
            }
            if (values.ContainsKey(StringTable.bEr()))
            {
                values.TryGetValue(StringTable.bEr(), out Separator);
            }
            // House falls back to a second key only if the primary key was absent or gave an empty
            // value, so the primary key wins when both are filled.
            if (string.IsNullOrEmpty(this.House) && values.ContainsKey(StringTable.bES()))
            {
                values.TryGetValue(StringTable.bES(), out this.House);
            }
        }

        public string Format()
        {
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            // This order drives the backward search: Postcode comes after Flat here even though
            // its field is declared before Flat.
            string[] parts = new string[] { Region, this.City, this.Settlement, this.Street, this.House, this.Title, this.Block, this.Flat, this.Postcode };
            char[] trimChars = new char[] { ' ', ',' };
            if (!string.IsNullOrEmpty(this.Title))
            {
                builder.Append(this.Title);
            }
            if (!string.IsNullOrEmpty(this.Block))
            {
                // IndexOf finds the part's own slot, and the loop steps back over empty parts;
                // with Block at slot 6 and Title empty, blockIndex moves from 5 to House at 4.
                int blockIndex = this.IndexOf(parts, this.Block) - 1;
                for (; blockIndex >= 0 && string.IsNullOrEmpty(parts[blockIndex]); blockIndex--)
                {
                }
                // With no non-empty earlier part, or no Separator text, the value is appended
                // trimmed rather than cut from Separator.
                if (blockIndex >= 0 && !string.IsNullOrEmpty(this.Separator))
                {
                    string previous = parts[blockIndex];
                    // The piece runs from just after the previous part's last occurrence up to the
                    // end of this value, so it keeps the punctuation between them, such as ", bl
                    // 2".
                    string piece = this.ExtractBetween(this.Separator, previous, this.Block);
                    builder.Append(piece);
                }
                else
                {
                    // The joining text is added only between pieces, never before the first one.
                    if (builder.Length > 0)
                    {
                        builder.Append(StringTable.LocalText487());
                    }
                    builder.Append(this.Block.Trim(trimChars));
                }
            }
            if (!string.IsNullOrEmpty(this.Flat))
            {
                int flatIndex = this.IndexOf(parts, this.Flat) - 1;
                for (; flatIndex >= 0 && string.IsNullOrEmpty(parts[flatIndex]); flatIndex--)
                {
                }
                if (flatIndex >= 0 && !string.IsNullOrEmpty(this.Separator))
                {
                    string previous = parts[flatIndex];
                    string piece = this.ExtractBetween(this.Separator, previous, this.Flat);
                    builder.Append(piece);
                }
                else
                {
                    if (builder.Length > 0)
                    {
                        builder.Append(StringTable.LocalText487());
                    }
                    builder.Append(this.Flat.Trim(trimChars));
                }
            }
            if (!string.IsNullOrEmpty(this.Postcode))
            {
                int postcodeIndex = this.IndexOf(parts, this.Postcode) - 1;
                for (; postcodeIndex >= 0 && string.IsNullOrEmpty(parts[postcodeIndex]); postcodeIndex--)
                {
                }
                if (postcodeIndex >= 0 && !string.IsNullOrEmpty(this.Separator))
                {
                    string previous = parts[postcodeIndex];
                    string piece = this.ExtractBetween(this.Separator, previous, this.Postcode);
                    builder.Append(piece);
                }
                else
                {
                    if (builder.Length > 0)
                    {
                        builder.Append(StringTable.LocalText487());
                    }
                    builder.Append(this.Postcode.Trim(trimChars));
                }
            }
            // Only the outer ends are trimmed; commas and spaces carried inside extracted pieces
            // stay.
            return builder.ToString().Trim(trimChars);
        }

        /// <summary>
        /// With source "Main St, 5, bl 2, fl 7", start "5" and end "bl 2": LastIndexOf(end) is 12,
        /// so endIndex is 16; the last "5" at or before 16 is at 9, so startIndex is 10, and the
        /// result is ", bl 2". An empty source or start returns end unchanged.
        /// </summary>
        private string ExtractBetween(string source, string start, string end)
        {
            if (string.IsNullOrEmpty(source))
            {
                return end;
            }
            if (string.IsNullOrEmpty(start))
            {
                return end;
            }
            int endIndex = source.LastIndexOf(end) + end.Length;
            int startIndex = source.LastIndexOf(start, endIndex) + start.Length;
            return source.Substring(startIndex, endIndex - startIndex);
        }

        /// <summary>
        /// Uses string equality and returns the first matching slot, so a value equal to an earlier
        /// part resolves to that earlier slot; -1 when nothing matches.
        /// </summary>
        private int IndexOf(string[] parts, string value)
        {
            for (int i = 0; i < parts.Length; i++)
            {
                if (parts[i] == value)
                {
                    return i;
                }
            }
            return -1;
        }
    }
}
