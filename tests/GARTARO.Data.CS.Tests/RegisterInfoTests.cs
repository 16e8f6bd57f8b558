using System;
using System.Linq;
using GARTARO.Data.CS.RegisterInfo.Contollers;
using GARTARO.Data.CS.RegisterInfo.Models;
using OBVEVO.Data;
using Xunit;

/// <summary>
/// The register of incoming mail (the toolbar's "registry mail" window): a registration added for a procedure is
/// listed on the first page with its procedure and the citizen debtor's short name, beside the open procedures.
/// </summary>
public class RegisterInfoTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public RegisterInfoTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void An_added_registration_is_listed_with_its_procedure()
    {
        Guid debtor = Guid.NewGuid(), procedure = Guid.NewGuid(), mail = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "Иванов Иван Иванович"));
        _db.Insert("ManagerProcedure", ("manproc_id", procedure), ("deptor_id", debtor),
            ("procedure_id", Guid.Parse("0000000a-0000-0000-0000-000000000000")), ("closed", false));

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                RegisterInfoController.AddToDB(new MassiveRegisterModel { Id = Guid.NewGuid(), Date = DateTime.Today, ManProcID = procedure,
                    ItemId = mail, Appointment = "Запрос в ФНС" });

                RegisterInfoModel model = RegisterInfoController.GetAllRegisteres(0);
                var row = model.CurrentRegisters.Single();
                Assert.Equal(("Запрос в ФНС", "РИ", "Иванов И. И.", mail), (row.Appointment, row.ProcedureName, row.DebtorName, row.ItemId));
                Assert.Equal(procedure, model.Procedures.Single().ProcedureId);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
