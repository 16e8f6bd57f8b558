using System;
using System.IO;
using Xunit;

/// <summary>The page the mail marks window opens (program folder/html/Forms) ships in the build output.</summary>
public class MailMarkPageTests
{
    [Fact]
    public void The_mail_marks_page_is_in_the_build_output()
    {
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", "mailMark.index.html")));
    }
}
