''' <summary>
''' The web pages the program's own code opens by a name of its own under OBVEVO.WebForms' PathHelper.FormsPath
''' (html/Forms beside the program): the monitoring window (UCProcedureSelector), the SRO dialog
''' (SroPropsForm), the trading platform's error page (Auction2ContentView, ElectroSKContentView, WebView2ContentBase,
''' BaseWebView2SectionView), the postal tab (ApiTabControl), the procedure's extensions (ProcedureContinueHistoryForm),
''' the certificate choice (AssemblyContentView, PacketRequestBridge) and the end of a registration (ProcedureFinishForm).
''' </summary>
Public Class PagesTests

    <Fact>
    Public Sub EveryPageTheProgramOpensIsInItsBuildOutput()
        Dim pages = {"monitoring_procedures.index.html", "sro_props.index.html", "retp_errors.index.html",
            "apiTab.index.html", "procedureContinueHistoryPerson.index.html", "digitalSignature\index.html",
            "CreateProcedure/index.finish.html"}
        Dim missing = pages.Where(Function(page) Not File.Exists(Path.Combine(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, page) _
            .Replace("\"c, Path.DirectorySeparatorChar))).ToList()
        Assert.Empty(missing)
    End Sub

End Class
