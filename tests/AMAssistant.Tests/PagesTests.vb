Imports System.Reflection
Imports ManagerProcedureForms

''' <summary>
''' The web pages the program's own code opens by name under OBVEVO.WebForms' PathHelper.FormsPath (html/Forms beside
''' the program): the monitoring window (UCProcedureSelector), the SRO dialog (SroPropsForm), the trading platform's
''' error page (Auction2ContentView, ElectroSKContentView, WebView2ContentBase, BaseWebView2SectionView), the postal tab
''' (ApiTabControl), the procedure's extensions (ProcedureContinueHistoryForm), the certificate choice
''' (AssemblyContentView, PacketRequestBridge), the end of a registration (ProcedureFinishForm), and the pages of 088 and
''' 115 that the program points there (MailInController's marks, DebtorForm's relative), and 009's packet request pages; and the Word add-in's installer,
''' which OfficeAddinInstaller starts from beside the program.
''' </summary>
Public Class PagesTests

    <Fact>
    Public Sub EveryFileTheProgramOpensIsInItsBuildOutput()
        Dim pages = {"monitoring_procedures.index.html", "sro_props.index.html", "retp_errors.index.html",
            "apiTab.index.html", "procedureContinueHistoryPerson.index.html", "digitalSignature\index.html",
            "CreateProcedure/index.finish.html", "mailMark.index.html", "relativeProps.index.html", "unionPacketRequest.index.html",
            "bankPacketRequest.index.html", "packetRequestKind.index.html", "requestSettings.index.html"}
        Dim files = pages.Select(Function(page) Path.Combine(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, page)).Append(
            CStr(GetType(OfficeAddinInstaller).GetMethod("GetNativeInstallerPath", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)))
        Assert.Empty(files.Where(Function(name) Not File.Exists(name.Replace("\"c, Path.DirectorySeparatorChar))))
    End Sub

End Class
