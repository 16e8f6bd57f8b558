using System;
using GARTARO.Data.CS.RegisterInfo.Contollers;
using GARTARO.Data.CS.RegisterInfo.Models;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The mass-media publication of a procedure (the Kommersant register's publication form): the numbers and date saved
/// for the procedure come back in its publication, which names Kommersant when no newspaper was chosen.
/// </summary>
public class MassMediaPublicationTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MassMediaPublicationTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_saved_publication_is_read_back_with_kommersant_as_the_default_newspaper()
    {
        Guid debtor = Guid.NewGuid(), procedure = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Ромашка"));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("deptor_id", debtor),
            ("procedure_id", Guid.Parse("00000006-0000-0000-0000-000000000000")));

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                MassMediaController.UpdatePublication(new MassMediaPublicationModel { ManProcId = procedure, NewspaperNumber = "41",
                    PublicationNumber = "77012345678", PublicationDate = new DateTime(2024, 3, 2) });

                MassMediaPublicationModel model = MassMediaController.GetModel(procedure);
                Assert.Equal(("41", "77012345678", new DateTime(2024, 3, 2), "ООО Ромашка"),
                    (model.NewspaperNumber, model.PublicationNumber, model.PublicationDate, model.DebtorName));
                Assert.Equal(("«Коммерсантъ»", Guid.Parse("00000095-0000-0000-0000-000000000000")), (model.NewspaperTitle, model.NewspaperId));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
