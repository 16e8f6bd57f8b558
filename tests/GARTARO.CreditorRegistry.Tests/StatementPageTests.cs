using System;
using System.IO;
using OBVEVO.Domain.Web;
using Xunit;

/// <summary>The page the creditor's statement window opens (PathHelper.GetPath) ships in the build output.</summary>
public class StatementPageTests
{
    [Fact]
    public void The_statement_page_is_in_the_build_output()
    {
        Assert.True(File.Exists(new Uri(PathHelper.GetPath("registry.statements.index.html")).LocalPath));
    }
}
