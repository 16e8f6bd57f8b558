/*
 * Holds the parts of a contact address and joins the non-blank ones into a single comma-separated
 * line; Country and RegionId are kept but left out of that line.
 */
using System.Text;

namespace GARTARO.Subsidiary.Data
{
    public class ContactAddress
    {
        public string PostIndex { get; set; }
        public string Region { get; set; }
        public string City { get; set; }
        public string AAddress { get; set; }
        public int? RegionId { get; set; }
        public string Country { get; set; }

        public string FullAddress
        {
            get
            {
                var sb = new StringBuilder();
                AddAddressPartToStringBuilder(PostIndex, sb);
                AddAddressPartToStringBuilder(Region, sb);
                AddAddressPartToStringBuilder(City, sb);
                AddAddressPartToStringBuilder(AAddress, sb);

                return sb.ToString();
            }
        }

        /// <summary>
        /// Skips parts that are null, empty or only whitespace, and writes a comma only before a
        /// part that follows one already written, so "123456", " ", "Town" gives "123456, Town".
        /// </summary>
        private void AddAddressPartToStringBuilder(string strPart, StringBuilder sb)
        {
            if (string.IsNullOrEmpty(strPart) || string.IsNullOrEmpty(strPart.Trim()))
                return;

            if (sb.Length > 0)
                sb.Append(", ");
            sb.Append(strPart.Trim());
        }
    }
}
