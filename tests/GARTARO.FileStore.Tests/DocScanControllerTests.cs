using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using GARTARO.FileStore.Core.Controllers;
using GARTARO.FileStore.Core.Interfaces;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.DocumentScans;
using OBVEVO.Domain.PassportDocument;
using Xunit;

/// <summary>
/// Replacing a stored scan: the manager re-adds the file already kept for the type, and a
/// spouse's scan stored with a full path is replaced and the change cancelled.
/// </summary>
public class DocScanControllerTests
{
    class Bridge : IManagerDocScanBridge
    {
        public string Folder;
        public DocumentScanList Stored;
        public string GetManagerFolderPath(Guid managerId) => Folder;
        public DocumentScanList GetManagerDocumentScanList(Guid managerId) => Stored;
        public void SaveManagerDocumentScanList(Guid managerId, DocumentScanList list) => Stored = list;
        public string GetCurrentFMPath() => Path.GetDirectoryName(Folder);
        public void SendStatisticsAddPassport() { }
        public void SendStatisticsAddINN() { }
        public void SendStatisticsAddSNILS() { }
    }

    /// <summary>The user answers "yes" to the replace question; warnings are kept.</summary>
    class Alert : IDocScanControllerAlert
    {
        public readonly List<string> Warnings = new List<string>();
        public void Warning(IWin32Window owner, string message) => Warnings.Add(message);
        public bool YesNo(IWin32Window owner, string message) => true;
    }

    static string NewFolder() =>
        Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gartaroa_fm_" + Guid.NewGuid().ToString("N"))).FullName;

    [Fact]
    public void Re_adding_the_stored_scan_of_the_same_type_keeps_it()
    {
        var bridge = new Bridge { Folder = NewFolder() };
        var stored = Path.Combine(bridge.Folder, "Копия_паспорта.pdf");
        File.WriteAllText(stored, "%PDF-1.4");
        bridge.Stored = new DocumentScanList { DocumentsList = { new DocumentScan { Type = "паспорт", Name = "Копия_паспорта.pdf", FilePath = "Копия_паспорта.pdf" } } };
        var alert = new Alert();
        var controller = (ManagerDocScanController)Activator.CreateInstance(typeof(ManagerDocScanController),
            BindingFlags.Instance | BindingFlags.NonPublic, null, new object[] { bridge, Guid.NewGuid(), alert }, null);

        var list = controller.AddDocument(new DocumentScan { Type = "паспорт", Name = "Копия_паспорта", FilePath = stored });

        Assert.Empty(alert.Warnings);
        Assert.NotNull(list);
        Assert.Equal("%PDF-1.4", File.ReadAllText(stored));
        Assert.Equal(stored, Assert.Single(controller.LoadDocuments().DocumentsList).FilePath);
    }

    [Fact]
    public void Cancelling_restores_a_spouse_scan_stored_with_its_full_path()
    {
        var folder = NewFolder();
        var original = Path.Combine(folder, "о_заключении_брака.pdf");
        File.WriteAllText(original, "свидетельство");
        var replacement = Path.Combine(NewFolder(), "новый.jpg");
        File.WriteAllText(replacement, "новый скан");

        using (var controller = new SpouseDocScanController(folder, new Spouse { MarriageCert = new CertificateInfo { DocFilePath = original } }))
        {
            Assert.Equal("о_заключении_брака.jpg", controller.AddDocument(replacement, SpouseDocScanController.TYPE_MARRIAGE_CERT));
            Assert.False(File.Exists(original));

            controller.CancelChanges();
        }

        Assert.Equal("свидетельство", File.ReadAllText(original));
        Assert.False(File.Exists(Path.Combine(folder, "о_заключении_брака.jpg")));
    }
}
