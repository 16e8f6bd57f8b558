using System.IO;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>The page the procedure status window (FormProcedureStatus) opens ships in the build output.</summary>
public class ProcedureStatusPageTests
{
    [Fact]
    public void The_page_the_status_window_opens_is_in_the_build_output()
    {
        Assert.True(File.Exists(PathHelper.GetPath("procedureStatus.index.html")));
    }
}
