using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using GARTARO.FileStore.Core.Controllers;
using GARTARO.FileStore.Core.Interfaces;
using GARTARO.FileStore.Forms;
using OBVEVO.Domain.DocumentScans;
using Xunit;

/// <summary>
/// A manager's document scan added through the add-document dialog's page call, stored in the
/// manager's folder of the file store and listed again by the scans tab's controller.
/// </summary>
public class DocumentScansTests
{
    /// <summary>The host program's side: the manager's folder and the stored list.</summary>
    class Bridge : IManagerDocScanBridge
    {
        public string Folder;
        public DocumentScanList Stored;
        public readonly List<string> Statistics = new List<string>();
        public string GetManagerFolderPath(Guid managerId) => Folder;
        public DocumentScanList GetManagerDocumentScanList(Guid managerId) => Stored;
        public void SaveManagerDocumentScanList(Guid managerId, DocumentScanList list) => Stored = list;
        public string GetCurrentFMPath() => Path.GetDirectoryName(Folder);
        public void SendStatisticsAddPassport() => Statistics.Add("passport");
        public void SendStatisticsAddINN() => Statistics.Add("inn");
        public void SendStatisticsAddSNILS() => Statistics.Add("snils");
    }

    /// <summary>The page a window opens: the address it keeps in _formURL.</summary>
    static string PageOf(object window) =>
        (string)window.GetType().GetField("_formURL", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(window);

    [Fact]
    public void A_scan_saved_from_the_add_dialog_is_copied_into_the_managers_folder_and_listed()
    {
        var root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gartaroa_fm_" + Guid.NewGuid().ToString("N"))).FullName;
        var scan = Path.Combine(root, "скан паспорта.pdf");
        File.WriteAllText(scan, "%PDF-1.4");
        var bridge = new Bridge { Folder = Path.Combine(root, "Manager") };
        var controller = new ManagerDocScanController(bridge, Guid.NewGuid());

        using (var dialog = new AddSimpleDocumentForm(controller, ManagerDocScanController.TYPE_PASSPORT))
        {
            Assert.True(File.Exists(PageOf(dialog)), PageOf(dialog));
            Assert.NotEqual(IntPtr.Zero, dialog.Handle);
            Assert.Contains("\"type\":\"паспорт\"", dialog.GetDocumentTypes());

            dialog.SaveAndClose("{\"type\":\"паспорт\",\"name\":\"Копия_паспорта\",\"path\":" + Newtonsoft.Json.JsonConvert.ToString(scan) + "}");
            var until = DateTime.Now.AddSeconds(30);
            while (dialog.DialogResult != DialogResult.OK && DateTime.Now < until)
                Application.DoEvents();

            Assert.Equal(DialogResult.OK, dialog.DialogResult);
            var saved = Assert.Single(dialog.SavedDocs.DocumentsList);
            Assert.Equal(Path.Combine(bridge.Folder, "Копия_паспорта.pdf"), saved.FilePath);
        }
        Assert.True(File.Exists(Path.Combine(bridge.Folder, "Копия_паспорта.pdf")));
        Assert.Equal(new[] { "passport" }, bridge.Statistics.ToArray());
        Assert.Equal("Копия_паспорта.pdf", Assert.Single(controller.LoadDocuments().DocumentsList).Name);
    }

    [Fact]
    public void A_scan_deleted_from_the_tabs_page_leaves_the_managers_folder_and_the_list()
    {
        var root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gartaroa_fm_" + Guid.NewGuid().ToString("N"))).FullName;
        var bridge = new Bridge { Folder = Directory.CreateDirectory(Path.Combine(root, "Manager")).FullName };
        var scan = Path.Combine(bridge.Folder, "Копия_паспорта.pdf");
        File.WriteAllText(scan, "%PDF-1.4");
        bridge.Stored = new DocumentScanList { DocumentsList = { new DocumentScan { Type = "паспорт", Name = "Копия_паспорта.pdf", FilePath = "Копия_паспорта.pdf" } } };

        using (var tab = new UCDocumentScansTab())
        {
            Assert.True(File.Exists(PageOf(tab)), PageOf(tab));
            tab.Init(new ManagerDocScanController(bridge, Guid.NewGuid()));
            // The page holds each scan as the tab lists it: its path as a file URL.
            tab.DeleteDocument("{\"type\":\"паспорт\",\"name\":\"Копия_паспорта.pdf\",\"path\":" + Newtonsoft.Json.JsonConvert.ToString(new Uri(scan).ToString()) + "}");
            var until = DateTime.Now.AddSeconds(30);
            while (File.Exists(scan) && DateTime.Now < until)
                Application.DoEvents();
        }
        Assert.False(File.Exists(scan));
        Assert.Empty(bridge.Stored.DocumentsList);
    }
}
