// Part of the vendor web-services stand-in: the address service. It splits the address it is
// sent into its parts by the usual Russian abbreviations, as the vendor's suggestion does.
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace VendorServices
{
    static class Addresses
    {
        static readonly Regex PostalCode = new Regex(@"^\d{6}$");
        static readonly Regex Region = new Regex(@"(^|\s)(обл\.?|область|край|респ\.?|республика|АО|автономный округ)(\s|$)", RegexOptions.IgnoreCase);
        static readonly Regex Area = new Regex(@"(^|\s)(р-н|район)(\s|$)", RegexOptions.IgnoreCase);
        static readonly Regex City = new Regex(@"^(г\.?|город)\s+\S", RegexOptions.IgnoreCase);
        static readonly Regex Settlement = new Regex(@"^(с\.?|село|пос\.?|п\.?|поселок|посёлок|пгт|рп|д\.?|дер\.?|деревня|ст-ца|станица|х\.?|хутор)\s+\D", RegexOptions.IgnoreCase);
        static readonly Regex Street = new Regex(@"(^|\s)(ул\.?|улица|пр-кт|пр-т|просп\.?|проспект|пер\.?|переулок|ш\.?|шоссе|б-р|бульвар|наб\.?|набережная|пл\.?|площадь|проезд|туп\.?|тупик|мкр\.?|микрорайон|линия|аллея)(\s|$)", RegexOptions.IgnoreCase);
        static readonly Regex House = new Regex(@"^(д\.?|дом)\s*(\S.*)$", RegexOptions.IgnoreCase);
        static readonly Regex Block = new Regex(@"^(корп\.?|корпус|к\.?|стр\.?|строение)\s*(\S.*)$", RegexOptions.IgnoreCase);
        static readonly Regex Flat = new Regex(@"^(кв\.?|квартира|оф\.?|офис|пом\.?|помещение)\s*(\S.*)$", RegexOptions.IgnoreCase);

        /// <summary>The parts of the address under the service's keys, or null for an empty search.</summary>
        public static Dictionary<string, string> Parse(string search)
        {
            if (string.IsNullOrWhiteSpace(search)) return null;
            var parts = search.Split(',').Select(p => Regex.Replace(p.Trim(), @"\s+", " ")).Where(p => p.Length > 0).ToList();
            var found = new Dictionary<string, string> { { "addressFull", string.Join(", ", parts) } };
            foreach (var part in parts)
            {
                Match m;
                if (PostalCode.IsMatch(part)) Put(found, "postal_code", part);
                else if ((m = House.Match(part)).Success && char.IsDigit(m.Groups[2].Value[0])) Put(found, "house", m.Groups[2].Value);
                else if ((m = Block.Match(part)).Success && char.IsDigit(m.Groups[2].Value[0])) Put(found, "block", m.Groups[2].Value);
                else if ((m = Flat.Match(part)).Success && char.IsDigit(m.Groups[2].Value[0])) Put(found, "flat", m.Groups[2].Value);
                else if (City.IsMatch(part)) Put(found, "city", part);
                else if (Area.IsMatch(part)) Put(found, "area", part);
                else if (Region.IsMatch(part)) Put(found, "region", part);
                else if (Street.IsMatch(part)) Put(found, "street", part);
                else if (Settlement.IsMatch(part)) Put(found, "settlement", part);
            }
            return found;
        }

        // the first part of a kind wins, as in a written address the broader part comes first
        static void Put(Dictionary<string, string> found, string key, string value)
        {
            if (!found.ContainsKey(key)) found[key] = value;
        }
    }
}
