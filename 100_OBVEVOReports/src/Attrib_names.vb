''' <summary>
''' Holds the string keys, Word file names and document-kind constants used for report generation,
''' and its shared instance registers each template element name with the report library's element
''' factory. The singleton is created on first use of a shared member other than the constants, and
''' its private constructor does all the registration, so Documents.TheInstance.Init() only forces
''' that to happen before templates are processed. GenerateRegistryBuilding produces the building
''' registry document from the factory, renders it to a .doc file, strips the footer and opens it in
''' Word. GetBuildingRegistryExtractFileName builds per-creditor extract file names from the format
''' constants.
''' </summary>
Public NotInheritable Class Documents
    Public Const GridReport As String = "common::grid_report"
    Public Const GridReportWord As String = "common::grid_report_word"
    Public Const HtmlReportDoc As String = "common::html_report_doc"
    Public Const BalanceDoc As String = "common::balance"
    Public Const RegistryCurrent As String = "common::registry_current"
    Public Const ExpenseInventory As String = "common::expense_inventory"
    Public Const RegistryBuildings As String = "common::registry_buildings"
    Public Const RegistryBuildingsFileNameNoExt As String = "Реестр требований о передаче жилых помещений"
    Public Const RegistryBuildingsFileName As String = "Реестр требований о передаче жилых помещений.doc"
    ''' <summary>
    ''' The {0} slot receives the cleaned creditor name; this format and the one below must differ
    ''' only by the .doc suffix, because GetBuildingRegistryExtractFileName picks one of them by its
    ''' flag.
    ''' </summary>
    Public Const RegistryBuildingsExctractFileNameNoExtFmt As String = "Выписка из реестра требований о передаче жилых помещений для кредитора {0}"
    Public Const RegistryBuildingsExctractFileNameFmt As String = "Выписка из реестра требований о передаче жилых помещений для кредитора {0}.doc"
    Public Const RegistryClaimGridReport As String = "common::registry_claim_grid"

    Public Shared ReadOnly TheInstance As New Documents
    ''' <summary>
    ''' Has no body; calling it through TheInstance only ensures that the shared instance, and with
    ''' it every registration in the constructor, already exists.
    ''' </summary>
    Public Sub Init()

    End Sub

    Private Sub New()
        ' ЭЛЕМЕНТЫ-СУЩНОСТИ
        CS.ReportLib.ElementFactory.TheInstance.Register("ДОКУМЕНТ", GetType(EDocumentInfo))
        CS.ReportLib.ElementFactory.TheInstance.Register("УПРАВЛЯЮЩИЙ", GetType(EManager))
        CS.ReportLib.ElementFactory.TheInstance.Register("ПРЕДПРИЯТИЕ", GetType(EDeptor))
        CS.ReportLib.ElementFactory.TheInstance.Register("ГРАЖДАНИН", GetType(EPhysical))
        CS.ReportLib.ElementFactory.TheInstance.Register("ПРОЦЕДУРА", GetType(EProcedure))
        CS.ReportLib.ElementFactory.TheInstance.Register("СОБРАНИЕ", GetType(EAssembly))
        CS.ReportLib.ElementFactory.TheInstance.Register("ИФНС", GetType(ETax))
        CS.ReportLib.ElementFactory.TheInstance.Register("СУД", GetType(ECourt))
        CS.ReportLib.ElementFactory.TheInstance.Register("БАНК", GetType(EBank))
        CS.ReportLib.ElementFactory.TheInstance.Register("ГАЗЕТА", GetType(ENewsPaper))
        CS.ReportLib.ElementFactory.TheInstance.Register("ОРГАНИЗАЦИЯ", GetType(EOrganization))
        CS.ReportLib.ElementFactory.TheInstance.Register("КРЕДИТОР", GetType(ECreditor))
        CS.ReportLib.ElementFactory.TheInstance.Register("ФИСКАЛЬНЫЙ_ОРГАН", GetType(EOther))
        CS.ReportLib.ElementFactory.TheInstance.Register("УПОЛНОМОЧЕННЫЙ_ОРГАН", GetType(ECommissioner))
        CS.ReportLib.ElementFactory.TheInstance.Register("СРО", GetType(ESelfControl))
        CS.ReportLib.ElementFactory.TheInstance.Register("ДЕБИТОР", GetType(EDebitor))
        CS.ReportLib.ElementFactory.TheInstance.Register("КОНТРАГЕНТ", GetType(EDefendant))


        ' ГРУППЫ
        CS.ReportLib.ElementFactory.TheInstance.Register("ДОХОДЫ_РАСХОДЫ", GetType(EAccountTransaction))
        ' ОТДЕЛЬНЫЕ ЭЛЕМЕНТЫ
        CS.ReportLib.ElementFactory.TheInstance.Register("ИСХОДЯЩЕЕ", GetType(EMailOut))
        CS.ReportLib.ElementFactory.TheInstance.Register("РЕЕСТРЫ", GetType(ERegisters))
        CS.ReportLib.ElementFactory.TheInstance.Register("ИМУЩЕСТВО", GetType(EItemList))

        CS.ReportLib.ElementFactory.TheInstance.Register("grid", GetType(Global.OBVEVO.Common.CS.Reports.EGrid))
        CS.ReportLib.ElementFactory.TheInstance.Register("html", GetType(ERawHtml))
    End Sub

    ''' <summary>
    ''' Example: creditor name "X" with the default flag gives the extract format with "X" in place
    ''' of {0}, ending in .doc. The name is first normalized by the util helper, and then Trim
    ''' removes invalid file-name characters from both ends.
    ''' </summary>
    Public Shared Function GetBuildingRegistryExtractFileName(creditorname As String, Optional withextenstion As Boolean = True) As String
        Return String.Format(IIf(withextenstion, RegistryBuildingsExctractFileNameFmt, RegistryBuildingsExctractFileNameNoExtFmt),
                             Global.OBVEVO.Common.Util.NormalizeFileName(creditorname).Trim(Global.OBVEVO.FM.CommonFM.InvalidLastFileNameChars))
    End Function

    Public Sub GenerateRegistryBuilding(context As RegistryBuildingsContext, Optional dstFileName As String = Nothing)
        Dim doc As CS.ReportLib.IDocument = CS.ReportLib.DocumentFactory.TheInstance.Produce(Documents.RegistryBuildings, context)
        doc.AddElement(New ERegistryBuildings())
        ' Without a destination, the file goes to the temp folder under a random prefix plus the
        ' fixed registry file name, so repeated runs get distinct files.
        Dim dstfilepath As String = IIf(dstFileName Is Nothing, System.IO.Path.Combine(Global.OBVEVO.Common.Settings.Instance.TempFolder, System.IO.Path.GetRandomFileName() + "_" + Documents.RegistryBuildingsFileName), dstFileName)
        Dim ctrl As New CS.ReportLib.GenerationController(doc, False, dstfilepath, False) 'false вместо is_msword
        ctrl.Generate()
        ' Runs after Generate because it edits the file just written; the edited file is then
        ' opened in Word.
        BO.ComBO.DeleteFooterFromRegistryBuilding(dstfilepath)
        BO.ComBO.OpenWordDocument(dstfilepath, False, False, False, False, False, "")
    End Sub


End Class

''' <summary>
''' String constants naming document output kinds; none of them is referenced elsewhere in this
''' file.
''' </summary>
Public Class TypeDocument
    Public Const Word As String = "word"
    Public Const Excel As String = "excel"
    Public Const System As String = "system"
    Public Const OpenXML As String = "openxml"
End Class
