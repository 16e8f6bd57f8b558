using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GARTARO.MailMark;
using GARTARO.MailMark.Forms;
using GARTARO.MailMark.Model;
using Xunit;

/// <summary>
/// Marks of incoming mail as the marks page edits them (MailMarkExternal.Save) and as the mail
/// list sets them, over a database made from the schema.
/// </summary>
public class MailMarkTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MailMarkTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    object MarkOf(Guid mailId) => _db.Scalar("SELECT code_mark FROM MailIn WHERE mail_id = @p0", mailId);

    [Fact]
    public void A_named_mark_is_set_on_mails_and_taken_off_them_when_its_name_is_cleared()
    {
        Guid first = Guid.NewGuid(), second = Guid.NewGuid();
        _db.Insert("MailIn", ("mail_id", first));
        _db.Insert("MailIn", ("mail_id", second));
        var statistics = new List<MarkStatisticSection>();
        var controller = MailMarkFactory.GetMailInMarkController(sendStatisticAction: statistics.Add);

        using (var form = new Form())
        {
            var page = new MailMarkExternal(form, controller);
            Assert.Empty(controller.GetMarks());
            page.Save("[{\"codeNumber\":1,\"name\":\" Срочно \",\"colorCode\":\"#ff0000\"},{\"codeNumber\":2,\"name\":\"\",\"colorCode\":\"\"}]");
            Assert.Equal(DialogResult.OK, form.DialogResult);

            var mark = Assert.Single(controller.GetMarks());
            Assert.Equal("Срочно", mark.Name);
            Assert.Equal(new[] { MarkStatisticSection.AddNewMark, MarkStatisticSection.ChangeColor }, statistics.ToArray());

            controller.AddMarkToMails(new[] { first, second }, mark.CodeNumber);
            Assert.Equal((short)1, MarkOf(first));
            controller.ClearMarks(new[] { second });
            Assert.Null(MarkOf(second));

            page.Save("[{\"codeNumber\":1,\"name\":\"\",\"colorCode\":\"#ff0000\"}]");
            Assert.Empty(controller.GetMarks());
            Assert.Null(MarkOf(first));
        }
    }
}
