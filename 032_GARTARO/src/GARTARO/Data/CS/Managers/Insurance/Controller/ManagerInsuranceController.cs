using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.Managers.Insurance.Forms;
using GARTARO.Data.CS.Managers.Insurance.Models;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.Data.BO;

namespace GARTARO.Data.CS.Managers.Insurance.Controller
{
    /// <summary>
    /// The insurance contracts of one manager (Manager.insurance_json) for the procedure card's page.
    /// </summary>
    public class ManagerInsuranceController
    {
        private readonly ManagerDS _managerData;

        public ManagerInsuranceController(ManagerDS managerData)
        {
            _managerData = managerData;
        }

        private ManagerDS.ManagerRow Row => _managerData.Manager[0];

        public IList<ManagerInsurance> GetInsuranceList()
        {
            string json = Row.Isinsurance_jsonNull() ? null : Row.insurance_json;
            if (string.IsNullOrEmpty(json)) return new List<ManagerInsurance>();
            return JsonConvert.DeserializeObject<List<ManagerInsurance>>(json) ?? new List<ManagerInsurance>();
        }

        /// <summary>
        /// Opens the contracts' window with a new contract added; after OK the list is stored in
        /// insurance_json and the old single-contract columns are blanked, as the manager's card does.
        /// </summary>
        public void AddNewInsurance()
        {
            string json = Row.Isinsurance_jsonNull() ? null : Row.insurance_json;
            using (var form = new FormInsuranceMain(json, Row["ensurence_name"] as string, Row["ensurence_number"] as string))
            {
                form.AddInsurance();
                if (form.ShowDialog() != DialogResult.OK) return;
            }
            Row.insurance_json = CommonInsurance.GetJson();
            Row["ensurence_name"] = string.Empty;
            Row["ensurence_number"] = string.Empty;
            ManagerBO.Update(_managerData);
        }

        /// <summary>The last contract of the list, or null when there is none.</summary>
        public ManagerInsurance GetLastInsurance()
        {
            return GetInsuranceList().LastOrDefault();
        }
    }
}
