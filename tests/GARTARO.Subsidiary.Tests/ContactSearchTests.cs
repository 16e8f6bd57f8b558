using System;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.Subsidiary.Data;
using Xunit;

/// <summary>The search for a person among the contacts (the control person form's lookup by name).</summary>
public class ContactSearchTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ContactSearchTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_person_without_a_middle_name_is_found_by_name()
    {
        using (var conn = _db.Open())
        {
            var bo = new ControlPersonBO(conn, Guid.NewGuid());
            bo.AddContact(new ContactInfo { Lastname = "Смирнов", Firstname = "Олег", IsPhysical = true });

            Assert.Equal("Олег", Assert.Single(bo.FindPhysicalContactsByName("смирнов олег")).Firstname);
        }
    }

    [Fact]
    public void A_contact_with_an_issue_date_and_no_issuing_text_is_saved_and_read_back_with_that_date()
    {
        using (var conn = _db.Open())
        {
            var bo = new ControlPersonBO(conn, Guid.NewGuid());
            var id = bo.AddContact(new ContactInfo { Lastname = "Кузнецов", Firstname = "Иван", IsPhysical = true, PassportGivenDate = new DateTime(2003, 2, 1) });

            Assert.Equal(new DateTime(2003, 2, 1), bo.GetContactById(id).PassportGivenDate);
        }
    }
}
