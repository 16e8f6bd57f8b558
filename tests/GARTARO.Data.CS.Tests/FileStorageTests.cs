using System;
using System.IO;
using GARTARO.Data.CS.FileStorage.BO;
using Xunit;

/// <summary>
/// The folder of a procedure in the file storage: the manager's folder, then the debtor with the
/// procedure type; closed procedures move under the manager's archive.
/// </summary>
public class FileStorageTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public FileStorageTests(SchemaDatabase db) { _db = db; }

    Guid Procedure(Guid manager, string debtorName, bool closed)
    {
        Guid debtor = Guid.NewGuid(), type = Guid.NewGuid(), manproc = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", debtorName));
        _db.Insert("ProcedureList", ("procedure_id", type), ("shortname", "КП"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("manager_id", manager), ("deptor_id", debtor),
            ("procedure_id", type), ("closed", closed));
        return manproc;
    }

    [Fact]
    public void The_procedure_folder_is_built_from_the_manager_and_the_debtor()
    {
        var root = OBVEVO.Common.Settings.Instance.AConnectedFMRoot;
        Guid manager = Guid.NewGuid(), saved = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"), ("firstname", "Пётр"), ("middlename", "Сергеевич"));
        _db.Insert("Manager", ("manager_id", saved), ("lastname", "Петров"), ("firstname", "Иван"), ("middlename", "Ильич"),
            ("filestorage", "Папка Петрова"));
        var open = Procedure(manager, "ООО «Ромашка»", false);
        var closed = Procedure(manager, "ООО «Ромашка»", true);
        var withSavedFolder = Procedure(saved, "ИП Сидоров", false);

        using (var conn = _db.Open())
        {
            var bo = new FileStorageBO(conn);

            Assert.Equal(Path.Combine(root, "Документы Иванов ПС", "ООО Ромашка, КП"), bo.GetProcedureFolder(open));
            Assert.Equal(Path.Combine(root, "Документы Иванов ПС", "Архив", "ООО Ромашка, КП"), bo.GetProcedureFolder(closed));
            Assert.Equal(Path.Combine(root, "Папка Петрова", "ИП Сидоров, КП"), bo.GetProcedureFolder(withSavedFolder));
        }
    }

    [Fact]
    public void A_saved_manager_folder_with_a_slash_stays_one_folder_of_the_storage()
    {
        var root = OBVEVO.Common.Settings.Instance.AConnectedFMRoot;
        var manager = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Петров"), ("filestorage", "Петров/Сидоров"));
        var manproc = Procedure(manager, "ИП Сидоров", false);

        using (var conn = _db.Open())
            Assert.Equal(Path.Combine(root, "Петров-Сидоров", "ИП Сидоров, КП"), new FileStorageBO(conn).GetProcedureFolder(manproc));
    }
}
