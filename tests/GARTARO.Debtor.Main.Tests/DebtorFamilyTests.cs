using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using GARTARO.Debtor.Main.DebtorFamily.DataSets;
using GARTARO.Debtor.Main.DebtorFamily.Helpers;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.PassportDocument;
using Xunit;

public class DebtorFamilyTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;
    public DebtorFamilyTests(SchemaDatabase db) => _db = db;

    [Fact]
    public void Imported_relatives_read_back_as_spouse_dependents_and_heirs_and_a_spouse_edit_is_kept()
    {
        var debtor = Guid.NewGuid();
        var ds = new DebtorFamilyDS();
        DebtorFamilyDS.DebtorFamilyRow Row(string last, RelationshipType relationship)
        {
            var row = ds.DebtorFamily.NewDebtorFamilyRow();
            row.id = Guid.NewGuid();
            row.debtor_id = debtor;
            row.lastname = last;
            row.firstname = "Имя";
            row.relationship = (short)relationship;
            row.sex = relationship == RelationshipType.Spouse;
            row.is_heir = false;
            row.is_dependent = relationship == RelationshipType.Child;
            ds.DebtorFamily.AddDebtorFamilyRow(row);
            return row;
        }
        var spouseRow = Row("Иванова", RelationshipType.Spouse);
        spouseRow.certificates_json = DebtorFamilyDAO.SerializeCertificates(new Dictionary<CertificateType, CertificateInfo>
        {
            [CertificateType.Marriage] = new CertificateInfo(CertificateType.Marriage) { Serial = "I-МЮ", Number = "123456" }
        });
        Row("Иванов", RelationshipType.Child);
        Row("Петров", RelationshipType.None).is_heir = true;

        using (var conn = _db.Open())
        {
            var dao = new DebtorFamilyDAO(conn);
            dao.AddFromDataSet(ds);

            var spouses = new SpouseAdapter(debtor).MapToSpouseList(dao.GetDebtorFamilyMembersByDebtorId(debtor));
            var spouse = Assert.Single(spouses);
            Assert.Equal("Иванова", spouse.LastName);
            Assert.Equal("123456", spouse.MarriageCert.Number);
            Assert.Equal("Иванов", Assert.Single(dao.GetDependentsByDebtorId(debtor)).Lastname);
            Assert.Equal("Петров", Assert.Single(dao.GetHeirsByDebtorId(debtor)).Lastname);

            spouse.LastName = "Сидорова";
            var edited = new SpouseAdapter(debtor).MapFromSpouse(spouse, dao.GetById(spouseRow.id));
            dao.Update(edited.Id, edited);
            var stored = dao.GetById(spouseRow.id);
            Assert.Equal("Сидорова", stored.Lastname);
            Assert.Equal("123456", stored.Certificates[CertificateType.Marriage].Number);
            Assert.Equal(RelationshipType.Spouse, stored.Relationship);
        }
    }
}
