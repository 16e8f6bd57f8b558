using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.UserPermission;
using GARTARO.Data.CS.UserPermission.Forms;
using GARTARO.Domain;
using Xunit;

/// <summary>
/// The users window of the Pro edition (ShowUserPermissions): a login typed and added becomes a user with the
/// initial work-group roles and shows in the list.
/// </summary>
public class UserListEnterpriseTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public UserListEnterpriseTests(SchemaDatabase db) { _db = db; }

    static IEnumerable<Control> All(Control parent) =>
        parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

    [Fact]
    public void An_added_login_becomes_a_listed_user_with_the_initial_roles()
    {
        using (var conn = _db.Open())
        using (var form = new FormUserListEnterprise(conn, new User { Login = "admin" }, Guid.Empty, false))
        {
            form.Show();
            var controls = All(form).ToList();
            controls.OfType<TextBox>().Single().Text = "sidorov";
            controls.OfType<Button>().Single(b => b.Text == "Добавить").PerformClick();

            var listed = controls.OfType<ListBox>().Single().Items.Cast<User>().Select(u => u.Login);
            Assert.Contains("sidorov", listed);
            var controller = new UserPermissionController(conn);
            var user = controller.GetUserList().Single(u => u.Login == "sidorov");
            Assert.Equal(new[] { 1 }, controller.GetProjectGroupRoles(user).Select(r => r.ProjectGroup.Id));
        }
    }
}
