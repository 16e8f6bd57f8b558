/*
 * Holds six strings copied by position into named public fields, built by
 * DataSetLoader.BuildRecord.
 */
using System.Collections.Generic;
using log4net;

namespace DataAccess
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TextColumns
    {
        public string Key;
        public string Label;
        public string Street;
        public string Detail;
        public string City;
        public string Region;

        /// <summary>
        /// Reads indices 0 to 5, so a list with fewer than six items throws.
        /// </summary>
        public TextColumns(IList<string> items)
        {
            Key = items[0];
            Label = items[1];
            Street = items[2];
            Detail = items[3];
            City = items[4];
            Region = items[5];
        }
    }
}
