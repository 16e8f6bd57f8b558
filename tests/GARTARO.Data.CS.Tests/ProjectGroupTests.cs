using System;
using GARTARO.Data.CS.UserPermission;
using Xunit;

/// <summary>
/// A procedure's project group (the user-permission scope of the procedure) is read from the ProjectGroup table.
/// </summary>
public class ProjectGroupTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ProjectGroupTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_procedures_project_group_is_read_and_an_unknown_group_gives_none()
    {
        Guid procedure = Guid.NewGuid(), orphan = Guid.NewGuid();
        _db.Insert("ProjectGroup", ("project_group_id", 7), ("title", "Отдел банкротства"), ("description", null));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("project_group_id", 7));
        _db.Insert("ManagerProcedure", ("manproc_id", orphan), ("project_group_id", 8));

        using (var conn = _db.Open())
        {
            var group = ProjectGroupController.Instance.GetByManProcId(procedure, conn);

            Assert.Equal(7, group.Id);
            Assert.Equal("Отдел банкротства", group.Title);
            Assert.Equal(string.Empty, group.Description);
            Assert.Null(ProjectGroupController.Instance.GetByManProcId(orphan, conn));
        }
    }
}
