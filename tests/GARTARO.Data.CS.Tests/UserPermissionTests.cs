using System;
using System.Linq;
using GARTARO.Data.CS.UserPermission;
using GARTARO.Domain;
using Xunit;

/// <summary>
/// A new user gets an employee's role in the common work group and no access in the others; a changed role is saved,
/// and the groups open to the user follow it.
/// </summary>
public class UserPermissionTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public UserPermissionTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_new_users_roles_are_saved_changed_and_open_the_groups()
    {
        _db.Insert("ProjectGroup", ("project_group_id", 5), ("title", "Отдел торгов"));

        using (var conn = _db.Open())
        {
            var controller = new UserPermissionController(conn);
            controller.CreateUser(new User { Login = "petrov", Password = "1", FullName = "Петров П. П.", Position = "", Email = "",
                UserRoles = controller.GetInitialProjectGroupRoles() }, Guid.Empty);

            var user = controller.GetUserById(controller.GetUserList().Single(u => u.Login == "petrov").Id);
            Assert.Equal("Петров П. П.", user.FullName);
            var roles = controller.GetProjectGroupRoles(user).OrderBy(r => r.ProjectGroup.Id).ToList();
            Assert.Equal(new[] { 1, 5 }, roles.Select(r => r.ProjectGroup.Id));
            Assert.Equal(new[] { 3, 5 }, roles.Select(r => r.Role.AccessLevel));

            user.UserRoles = roles;
            Assert.Equal(new[] { 1 }, controller.GetAvailableProjectGroup(user, 3).Select(g => g.Id));
            controller.UpdateProjectGroupUserRole(user, roles[1].ProjectGroup, new Role { Id = 2 });
            user.UserRoles = controller.GetProjectGroupRoles(user);
            Assert.Equal(new[] { 1, 5 }, controller.GetAvailableProjectGroup(user, 3).Select(g => g.Id).OrderBy(i => i));
        }
    }
}
