/*
 * AddData serializes three sections of the ArbitrData given at construction to JSON: the
 * applicant, the creditors and the debtors. It stores each one in the shared ParamsVault instance
 * under the keys person, creditors and debtors.
 */
using OBVEVO.Interop;
using OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr;
using Interop.Arbitr;

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical
{
    public class FillArbitr : IArbitrActions
    {
        private readonly ArbitrData _arbitrData;
        public FillArbitr(ArbitrData arbitrData)
        {
            _arbitrData = arbitrData;
        }
        public void AddData()
        {
            var ser = new System.Web.Script.Serialization. JavaScriptSerializer();

            ParamsVault.Instance.AddData("person", ser.Serialize(_arbitrData.applicant));
            ParamsVault.Instance.AddData("creditors", ser.Serialize(_arbitrData.creditorsSection));
            ParamsVault.Instance.AddData("debtors", ser.Serialize(_arbitrData.debtorsSection));
        }
    }
}
