Imports System.Threading
Imports OBVEVO.Common

Namespace ManagerProcedureForms
    ''' <summary>
    ''' The program's start: logging and the Russian culture, then the login form LoginForm3
    ''' (database, update and licence checks, the login itself), which opens the main window
    ''' MainForm2 and hands it to GAppContext.Instance.
    ''' </summary>
    Module Program

        <STAThread()>
        Public Sub Main(ByVal args() As String)
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            log4net.Config.XmlConfigurator.Configure()

            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
            Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture

            AddHandler Application.ThreadException, Sub(sender, e) Alert.ShowErrorBox(e.Exception)
            AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender, e) Alert.ShowErrorBox(CType(e.ExceptionObject, Exception))

            Configure()
            GAppContext.Instance.MainForm = New LoginForm3(args)
            Application.Run(GAppContext.Instance)
        End Sub

        Friend Sub Configure()
            LicenseManager2.MatchManager = AddressOf LicenseManager3.IsManagerNameLicensed
            LicenseManager2.FilterManagers = AddressOf LicenseManager3.UpdateManagerLicenses
            With OBVEVO.Reports.CS.ReportLib.Config.TheInstance
                .TplDir = Settings.Instance.AXsltTemplateRoot
                .TmpDir = Settings.Instance.TempFolder
                .AppPrefix = OBVEVO.Reports.CS.ReportLib.Model.DocumentParam.PAU_PREFIX
            End With
            OBVEVO.Reports.CS.ReportLib.DocumentFactory.TheInstance.LoadDocumentMetainfo()
            OBVEVO.Reports.Documents.TheInstance.Init()
            LookupFilterRegistry.RegisterFilters()
        End Sub

    End Module
End Namespace
