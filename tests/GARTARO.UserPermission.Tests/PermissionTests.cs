using System.Collections.Generic;
using GARTARO.Domain;
using GARTARO.UserPermission;
using Xunit;

public class PermissionTests
{
    static readonly ProjectGroup Moscow = new ProjectGroup { Id = 1, Title = "Москва" }, Kazan = new ProjectGroup { Id = 2, Title = "Казань" };

    // Access levels as the rules read them: 1 superuser, 2 leader, 3 employee, 4 guest.
    static User UserWith(params (ProjectGroup group, int level)[] roles)
    {
        var user = new User { Login = "test", UserRoles = new List<ProjectGroupUserRole>() };
        foreach (var (group, level) in roles)
            user.UserRoles.Add(new ProjectGroupUserRole { ProjectGroup = group, Role = new Role { AccessLevel = level } });
        return user;
    }

    [Fact]
    public void Operation_is_allowed_by_the_role_held_in_the_procedure_group()
    {
        var employee = UserWith((Moscow, 3), (Kazan, 2));
        Assert.True(PermissionChecker.IsOperationAvailable(employee, Moscow, "DeleteCreditorMeeting"));
        Assert.False(PermissionChecker.IsOperationAvailable(employee, Moscow, "UpdateCreditorMeeting"));
        Assert.True(PermissionChecker.IsOperationAvailable(employee, Kazan, "UpdateCreditorMeeting"));
        Assert.False(PermissionChecker.IsOperationAvailable(UserWith((Moscow, 4)), Moscow, "CommonNewCommand"));

        // A superuser role from another group decides, but only in a group where the user has a role.
        var superuser = UserWith((Kazan, 1), (Moscow, 4));
        Assert.True(PermissionChecker.IsOperationAvailable(superuser, Moscow, "DeleteUser"));
        Assert.False(PermissionChecker.IsOperationAvailable(UserWith((Kazan, 1)), Moscow, "CommonNewCommand"));

        // Without a group, any of the user's roles may grant it; an unknown command grants nothing.
        Assert.True(PermissionChecker.IsOperationAvailable(employee, "UpdateCreditorMeeting"));
        Assert.False(PermissionChecker.IsOperationAvailable(employee, "NoSuchCommand"));
        // With nobody logged in there is no user, and the answer is no.
        Assert.False(PermissionChecker.IsOperationAvailable(null, "UpdateCreditorMeeting"));
    }
}
