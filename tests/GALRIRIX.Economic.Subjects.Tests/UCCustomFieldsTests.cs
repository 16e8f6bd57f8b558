using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.UI;
using Xunit;

namespace GALRIRIX.Economic.Subjects.Tests
{
    public class UCCustomFieldsTests
    {
        [Fact]
        public void DeleteRightAfterAddLeavesTheFieldsAsTheyWere()
        {
            var home = new Mock.Home();
            home.CustomFields.Add(new CustomField("Регион", "77"));
            using (var form = new Form())
            {
                var uc = new UCCustomFields();
                form.Controls.Add(uc);
                form.Show();
                uc.FillTable(home);

                ((Button)uc.Controls.Find("btnAdd", true)[0]).PerformClick();
                ((Button)uc.Controls.Find("btnDel", true)[0]).PerformClick();

                var grid = (DataGridView)uc.Controls.Find("dgvCustomFields", true)[0];
                Assert.Equal("Регион", grid.Rows[0].Cells[0].Value);
                Assert.Equal(2, grid.Rows.Count);
            }
        }
    }
}
