using System;
using System.Drawing;
using System.IO;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.FM;
using Xunit;

/// <summary>
/// The photos of a receivable (003's PhotoBO, which 032's FormDebtorDebtProps opens for it) in a file storage in a
/// temporary folder.
/// </summary>
public class PhotoBOTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public PhotoBOTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
        var settings = Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo", "AMA", "settings.config");
        var storage = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), _db.Name, "fm")).FullName;
        File.WriteAllText(settings, File.ReadAllText(settings).Replace("</Settings>", $"<FMPATH>{storage}</FMPATH></Settings>"));
        Settings.Instance.Reload();
    }

    [Fact]
    public void A_committed_photo_stays_when_a_later_edit_is_rolled_back()
    {
        Guid manager = Guid.NewGuid(), debtor = Guid.NewGuid(), manproc = Guid.NewGuid();
        _db.Insert("Manager", ("manager_id", manager), ("lastname", "Иванов"));
        _db.Insert("Deptor", ("deptor_id", debtor), ("name", "ООО Ромашка"));
        _db.Insert("ManagerProcedure", ("manproc_id", manproc), ("manager_id", manager), ("deptor_id", debtor),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)));
        var photo = Path.Combine(Path.GetTempPath(), _db.Name, "склад.png");
        using (var bitmap = new Bitmap(100, 80)) bitmap.Save(photo, System.Drawing.Imaging.ImageFormat.Png);

        using (var conn = _db.Open())
        {
            DB.g_Connection = conn;
            try
            {
                var photos = new PhotoBO(Guid.NewGuid(), manproc);
                bool readOnly = false;
                Assert.True(photos.AddPhotoByName(photo, 160, 120, null, ref readOnly));
                photos.Commit();

                photos.Rollback();
                Assert.True(File.Exists(Path.Combine(photos.RootFolder, "склад.png")));
                Assert.Equal("склад.png", photos.GetItemNameById(0));
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
