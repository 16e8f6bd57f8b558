using System;
using GARTARO.CreditorMeetings.Core;
using GARTARO.CreditorMeetings.Core.Interfaces;
using OBVEVO.Domain.CreditorMeetings;
using Xunit;

/// <summary>A creditor's representatives at a meeting as the page registers, lists and edits them.</summary>
public class RepresentativesTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public RepresentativesTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_representative_is_listed_with_its_status_and_an_edit_keeps_the_missing_document_empty()
    {
        Guid debtor = Guid.NewGuid(), manproc = Guid.NewGuid(), contact = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            ICreditorRepresentativeController controller = new CreditorRepresentativeController(conn);
            controller.CreateRepresentative(new CreditorRepresentativeRegister
                { CreditorContactId = contact.ToString(), FullName = "Петров Пётр Петрович", Status = 2 }, debtor, manproc);

            var listed = Assert.Single(controller.GetByDebtorIdByCreditorContactId(debtor, contact));
            Assert.Equal(2, listed.Status);

            listed.FullName = "Петров П. П.";
            controller.UpdateRepresentative(listed);
            Assert.Equal("Петров П. П.", _db.Scalar("SELECT name FROM AssemblyRepresentative WHERE repr_id = @p0", listed.Id));
            Assert.Null(_db.Scalar("SELECT document FROM AssemblyRepresentative WHERE repr_id = @p0", listed.Id));
        }
    }
}
