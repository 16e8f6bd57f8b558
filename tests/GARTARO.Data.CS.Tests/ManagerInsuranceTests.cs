using System;
using GARTARO.Data.CS.Managers.Insurance.Controller;
using OBVEVO.Data;
using Xunit;

namespace GARTARO.Data.CS.Tests
{
    /// <summary>The procedure card's page gets the manager's insurance contracts from Manager.insurance_json.</summary>
    public class ManagerInsuranceTests
    {
        private static ManagerInsuranceController ControllerFor(string insuranceJson)
        {
            var data = new ManagerDS();
            var row = data.Manager.NewManagerRow();
            row.manager_id = Guid.NewGuid();
            if (insuranceJson != null) row.insurance_json = insuranceJson;
            data.Manager.AddManagerRow(row);
            return new ManagerInsuranceController(data);
        }

        [Fact]
        public void ReadsTheStoredContractsAndTheLastOne()
        {
            var controller = ControllerFor("[{\"Name\":\"Страховая 1\",\"Number\":\"A-1\",\"StartDate\":\"2020-01-01T00:00:00\",\"EndDate\":\"2020-12-31T00:00:00\"}," +
                                           "{\"Name\":\"Страховая 2\",\"Number\":\"B-2\"}]");
            var list = controller.GetInsuranceList();
            Assert.Equal(2, list.Count);
            Assert.Equal(new DateTime(2020, 12, 31), list[0].EndDate);
            Assert.Equal("B-2", controller.GetLastInsurance().Number);

            Assert.Empty(ControllerFor(null).GetInsuranceList());
            Assert.Null(ControllerFor(null).GetLastInsurance());
        }
    }
}
