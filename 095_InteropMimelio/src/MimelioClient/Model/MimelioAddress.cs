using System;
using System.Collections.Generic;
using System.Text;

namespace Interop.Mimelio.MimelioClient.Model
{
    /// <summary>
    /// Address parts default to empty strings so checks and output never meet null unless the
    /// source dictionary holds a null value.
    /// </summary>
    public class MimelioAddress
    {
        public String PostIndex = String.Empty;
        public String Region = String.Empty;
        public String District = String.Empty;
        public String Area = String.Empty;
        public String City = String.Empty;
        public String Street = String.Empty;
        public String House = String.Empty;
        public String Flat = String.Empty;
        public String Block = String.Empty;
        public String FullAddress = String.Empty;

        public MimelioAddress()
        {
        }

        /// <summary>
        /// Copies only keys that are present, so missing keys keep their empty defaults;
        /// "federal_district" goes into District.
        /// </summary>
        public MimelioAddress(Dictionary<string, string> addressData)
        {
            if (addressData.ContainsKey("postal_code"))
            {
                addressData.TryGetValue("postal_code", out PostIndex);
            }
            if (addressData.ContainsKey("federal_district"))
            {
                addressData.TryGetValue("federal_district", out District);
            }
            if (addressData.ContainsKey("region"))
            {
                addressData.TryGetValue("region", out Region);
            }
            if (addressData.ContainsKey("area"))
            {
                addressData.TryGetValue("area", out Area);
            }
            if (addressData.ContainsKey("city"))
            {
                addressData.TryGetValue("city", out City);
            }
            if (addressData.ContainsKey("street"))
            {
                addressData.TryGetValue("street", out Street);
            }
            if (addressData.ContainsKey("house"))
            {
                addressData.TryGetValue("house", out House);
            }
            if (addressData.ContainsKey("flat"))
            {
                addressData.TryGetValue("flat", out Flat);
            }
            if (addressData.ContainsKey("block"))
            {
                addressData.TryGetValue("block", out Block);
            }
            if (addressData.ContainsKey("addressFull"))
            {
                addressData.TryGetValue("addressFull", out FullAddress);
            }
            // Settlement is used only when no city was given, so a city always takes precedence
            // over a settlement.
            if (string.IsNullOrEmpty(City) && addressData.ContainsKey("settlement"))
            {
                addressData.TryGetValue("settlement", out City);
            }
        }
        /// <summary>
        /// Builds the street-level part only: street, then house, block and flat, each preferably
        /// cut from FullAddress so its original prefix wording is kept.
        /// </summary>
        public string GetAAddress()
        {
            StringBuilder aAddr = new StringBuilder();
            // Order matters: the loops below walk back from a part to the nearest earlier
            // non-empty part in this array.
            string[] addrOrder = { PostIndex, District, Region, Area, City, Street, House, Block, Flat };
            char[] trimChar = { ' ', ',' };
            // End of the part last cut from FullAddress, so the next part is looked for after it.
            int end = -1;
            #region Addr construction logic
            if (!string.IsNullOrEmpty(Street))
            {
                aAddr.Append(Street);
            }
            if (!string.IsNullOrEmpty(House))
            {
                //First find InPart "House" position
                int hId = FindNotNull(addrOrder, House) - 1;
                while (hId >= 0 && string.IsNullOrEmpty(addrOrder[hId]))
                {
                    hId--;
                }
                // With no earlier non-empty part or no FullAddress, the bare value is appended
                // with a separator instead.
                if (hId >= 0 && !string.IsNullOrEmpty(FullAddress))
                {
                    //If InWord which stays before House is not null - find if full addr contains House and add this
                    string ePart = addrOrder[hId];
                    // StrTo returns the text between the previous part and the end of House, e.g.
                    // FullAddress "ул Ленина, д 5", Street "ул Ленина", House "5" gives ", д 5".
                    string inPart = StrTo(FullAddress, ePart, House, ref end);
                    aAddr.Append(inPart);
                }
                else
                {
                    if (aAddr.Length > 0)
                    {
                        aAddr.Append(", ");
                    }
                    aAddr.Append(House.Trim(trimChar));
                }
            }
            if (!string.IsNullOrEmpty(Block))
            {
                //First find InPart "Block" position
                int bId = FindNotNull(addrOrder, Block) - 1;
                while (bId >= 0 && string.IsNullOrEmpty(addrOrder[bId]))
                {
                    bId--;
                }
                if (bId >= 0 && !string.IsNullOrEmpty(FullAddress))
                {
                    //If InWord which stays before Block is not null - find if full addr contains Block and add this
                    string ePart = addrOrder[bId];
                    string inPart = StrTo(FullAddress, ePart, Block, ref end);
                    aAddr.Append(inPart);
                }
                else
                {
                    if (aAddr.Length > 0)
                    {
                        aAddr.Append(", ");
                    }
                    aAddr.Append(Block.Trim(trimChar));
                }
            }
            if (!string.IsNullOrEmpty(Flat))
            {
                //First find InPart "Flat" position
                int fId = Array.LastIndexOf(addrOrder, Flat) - 1;
                while (fId >= 0 && string.IsNullOrEmpty(addrOrder[fId]))
                {
                    fId--;
                }
                if (fId >= 0 && !string.IsNullOrEmpty(FullAddress))
                {
                    //If InWord which stays before Flat is not null - find if full addr contains Flat and add this
                    string ePart = addrOrder[fId];
                    string inPart = StrTo(FullAddress, ePart, Flat, ref end);
                    aAddr.Append(inPart);
                }
                else
                {
                    if (aAddr.Length > 0)
                    {
                        aAddr.Append(", ");
                    }
                    aAddr.Append(Flat.Trim(trimChar));
                }
            }
            #endregion
            // Trims leading and trailing spaces and commas left by the cut-out fragments, e.g. ",
            // д 5" at the start.
            return aAddr.ToString().Trim(trimChar);
        }
        /// <summary>
        /// Функция возвращает часть строки <paramref name="a"/> после последнего вхождения строки <paramref name="e"/>, стоящего перед последним вхождением <paramref name="i"/>, до конца этого вхождения <paramref name="i"/>
        /// When <paramref name="end"/> holds the end of the part cut before, the text starts there instead, and
        /// <paramref name="end"/> then moves to the end of <paramref name="i"/>.
        /// </summary>
        private string StrTo(string a, string e, string i, ref int end)
        {
            if (string.IsNullOrEmpty(a))
            {
                return i;
            }
            if (string.IsNullOrEmpty(e))
            {
                return i;
            }

            // The last occurrence is used, so a value repeated earlier in the address, such as a
            // house number inside the postcode, is not picked.
            int iPos = a.LastIndexOf(i);
            if (iPos < 0)
            {
                return i;
            }
            int iIndex = iPos + i.Length;
            // Searches backwards from the end of i; the check below rejects an e that overlaps i,
            // falling back to i alone.
            int ePos = a.LastIndexOf(e, iIndex);
            if (ePos < 0 || ePos + e.Length > iIndex)
            {
                return i;
            }
            int eIndex = end >= 0 ? end : ePos + e.Length;
            // Ends at the first i after e, so a later part containing i is not taken in.
            int firstPos = a.IndexOf(i, eIndex);
            if (firstPos < 0)
            {
                return i;
            }
            end = firstPos + i.Length;

            // Yields the text after e up to and including i.
            return a.Substring(eIndex, end - eIndex);
        }
        /// <summary>
        /// Поиск положения str в массиве строк массив. Возвращает позицию найденной строки в массиве массив, если строка не найдена, возвращает -1.
        /// </summary>
        private int FindNotNull(string[] array, string str)
        {
            for (int i = 0; i < array.Length; i++)
            {
                // Compares with ordinal string equality and returns the first match, which is then
                // used as the slot of the searched part.
                if (array[i] == str)
                {
                    return i;
                }
            }
            return -1;
        }
    }
}
