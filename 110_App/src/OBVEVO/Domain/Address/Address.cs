/*
 * Holds a postal address split into parts and formats it as one comma-separated line.
 * ToReadblestring appends each non-empty part in order from index to office, and leaves the city
 * out when the subject is a federal city naming the same place, so it is not printed twice. Two
 * private helpers strip a leading city prefix such as "г. " before that comparison.
 */
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace OBVEVO.Domain.Address
{
    public class Address
    {
        public string PostIndex { get; set; }
        /// <summary>
        /// Country is initialised here; the constructor covers every other part except
        /// AddressString, which starts null.
        /// </summary>
        public string Country { get; set; } = string.Empty;
        public string Subject { get; set; }
        public string Area { get; set; }
        public string City { get; set; }
        public string Street { get; set; }
        public string House { get; set; }
        public string Building { get; set; }
        public string Housing { get; set; }
        public string Office { get; set; }
        public string AddressString { get; set; }
        
        public string RegionCode { get; set; }

        public Address ()
        {
            PostIndex = string.Empty;
            Subject = string.Empty;
            Area = string.Empty;
            City = string.Empty;
            Street = string.Empty;
            House = string.Empty;
            Building = string.Empty;
            Housing = string.Empty;
            Office = string.Empty;
            RegionCode = string.Empty;
        }

        public string ToReadblestring ()
        {
            StringBuilder address = new StringBuilder();

            if (!string.IsNullOrEmpty(PostIndex))
                address.Append(PostIndex + ", ");

            if (!string.IsNullOrEmpty(Country))
                address.Append(Country + ", ");

            if (!string.IsNullOrEmpty(Subject))
                address.Append(Subject + ", ");

            if (!string.IsNullOrEmpty(Area))
                address.Append(Area + ", ");

            // Example: Subject "г. Москва" and City "Москва" both reduce to "Москва" and the
            // subject is federal, so the city is skipped; with Subject "Тверская обл." the city is
            // added. The equality test is case-sensitive, unlike IsFederalCity.
            if (!string.IsNullOrEmpty(City) && !string.IsNullOrEmpty(Subject))
            {
                var subjectCityText = GetCityWithoutDescription(Subject);
                var cityText = GetCityWithoutDescription(City);
                if (!IsFederalCity(Subject) || cityText != subjectCityText)
                    address.Append(City + ", ");
            }
            else if (!string.IsNullOrEmpty(City))
                address.Append(City + ", ");

            if (!string.IsNullOrEmpty(Street))
                address.Append(Street + ", ");

            if (!string.IsNullOrEmpty(House))
                address.Append(House + ", ");

            if (!string.IsNullOrEmpty(Building))
                address.Append(Building + ", ");

            if (!string.IsNullOrEmpty(Housing))
                address.Append(Housing + ", ");

            // Office gets no trailing separator; the final Trim removes the ", " left by whichever
            // part came last.
            if (!string.IsNullOrEmpty(Office))
                address.Append(Office);

            // Trim strips commas and spaces from both ends, so an address holding only a postal
            // index returns just the index.
            return address.ToString().Trim(',', ' ');
        }

        public static bool IsFederalCity(string city)
        {
            // Unanchored and case-insensitive, so any string containing one of the four names
            // matches; a null argument makes Regex.IsMatch throw, which ToReadblestring avoids by
            // checking Subject first.
            return Regex.IsMatch(city, "москва|санкт-петербург|севастополь|байконур", RegexOptions.IgnoreCase);
        }

        private string GetCityWithoutDescription(string city)
        {
            if(string.IsNullOrEmpty(city))
                return city;

            var cityText = city.Trim();
            var cityL = cityText.ToLower();

            // Only the lowered copy is tested against the prefixes, while the cut is taken from
            // the trimmed original, keeping its case; the trailing space in each prefix keeps a
            // name that merely begins with "г" from being cut.
            var cityDescription = new [] { "город ", "гор. ", "гор ", "г. ", "г " }
                .FirstOrDefault(d => cityL.StartsWith(d));

            return cityDescription != null ? SubstringCityDescription(cityDescription, cityText) : cityText;
        }

        private string SubstringCityDescription (string cityDescription, string cityText)
        {
            // Returns everything after the prefix: "г. Москва" minus the three-character "г. "
            // gives "Москва".
            return cityText.Substring(cityDescription.Length, cityText.Length - cityDescription.Length);
        }
    }
}
