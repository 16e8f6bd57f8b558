using System;
using System.Linq;
using GARTARO.Data.CS.RegisterInfo.BO;
using GARTARO.Data.CS.RegisterInfo.Models.kommersant;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The Kommersant register filtered by a procedure date alone (publications shown): a closed procedure that started by
/// that date is not listed, whichever of its two start dates it has.
/// </summary>
public class MassiveRegisterBOProcedureDateTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public MassiveRegisterBOProcedureDateTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_closed_procedure_is_not_listed_under_a_procedure_date()
    {
        Guid open = Guid.NewGuid(), closed = Guid.NewGuid(), debtor = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "Иванов Иван Иванович"));
        foreach (var (procedure, isClosed) in new[] { (open, false), (closed, true) })
        {
            _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("deptor_id", debtor), ("procedure_id", Guid.Parse("0000000a-0000-0000-0000-000000000000")),
                ("closed", isClosed), ("procedure_start", new DateTime(2024, 1, 10)), ("proc_start_resolute", new DateTime(2024, 1, 5)),
                ("procedure_finish", DateTime.Today.AddYears(1)));
        }

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var rows = MassiveRegisterBO.GetKommersantRegistersByFilters(new FilterParamsModel { IsShowSpecified = true, ProcedureDate = new DateTime(2024, 2, 1) });

                Assert.Equal(new[] { open }, rows.Select(r => r.Id));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
