/*
 * Holds two plain string properties, Inn and Ogrn, with no logic.
 */
namespace GARTARO.Data.CS.Subsidiary.Models
{
    public class MimelioDebtorData
    {
        public string Inn { get; set; }

        public string Ogrn { get; set; }
    }
}
