/*
 * Builds an HTML help page with the data for a final report on a bankruptcy procedure and writes
 * it as a UTF-8 file in the procedure's folder. An instance holds only the folder path and the
 * debtor name that form the file path. CreateFileReport calls HtmlGenerate, which picks a set of
 * sections from the procedure type and joins static section builders in a fixed order. Each
 * builder returns an HTML fragment. Values meant for copying go through GetStringDataTag, which
 * pairs a span id with a button that calls the page's copyText script. Money totals are summed
 * with LINQ over the model's item and claim lists.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.ManagerProcedure;
using static OBVEVO.Data.DBCommon;

namespace GARTARO.Data.CS.EFRSB;

/// <summary>
/// Генерация файла отчета
/// </summary>
public class ReportGeneration
{
    #region Fields

    /// <summary>
    /// Base folder of the procedure. It is set once by a constructor and never changed.
    /// GetReportFullFolderPath and GetFullPath read it on every call, so the folder the file goes
    /// into always follows from it.
    /// </summary>
    private string _procedureFolderPath;
    /// <summary>
    /// Debtor name placed in the report file name. The Guid constructor passes it through
    /// Util.NormalizeFileName first. The string constructor stores it unchanged.
    /// </summary>
    private string _debtorName;

    /// <summary>
    /// Compared by exact string equality with CurrentClaimInfo.Commitment in PhysicalCurrentClaims.
    /// Any difference in wording, spacing or case keeps a claim out of the row for persons engaged
    /// by the manager.
    /// </summary>
    private const string PayForActivitiesPersonsCommitment = "Оплата деятельности лиц, привлеченных арбитражным управляющим для обеспечения исполнения возложенных на него обязанностей в деле о банкротстве";
    /// <summary>
    /// Placeholder that ProcedureContinueTag puts in the court-date cell when an extension has
    /// neither date. It is written as plain text, so unlike filled cells it gets no span and no
    /// copy button.
    /// </summary>
    private const string EmptyValueMark = "—";
    #endregion

    #region Constructors

    /// <summary>
    /// Takes the folder and the debtor name as given. There is no database lookup and no
    /// NormalizeFileName call, so the caller must pass a name that can stand in a file name.
    /// </summary>
    public ReportGeneration(string testFolderPath, string testDebtorName)
    {
        _procedureFolderPath = testFolderPath;
        _debtorName = testDebtorName;
    }

    /// <summary>
    /// Resolves both fields from the database. The folder comes from FileStorageBO by procedure id,
    /// and the debtor name from the first row of the Deptor collection that DeptorBO returns for
    /// the debtor id.
    /// </summary>
    public ReportGeneration(Guid manProcId, Guid debtorId)
    {
        _procedureFolderPath = FileStorageBO.GetProcedureFolderPath(manProcId);
        var debtor = DeptorBO.GetById(debtorId);
        var debtorRow = debtor.Deptor[0];
        // The name is normalized here because GetReportFileName later puts it verbatim between the
        // prefix and the date of the file name.
        _debtorName = Util.NormalizeFileName(debtorRow.name);
    }
    #endregion

    #region Methods

    /// <summary>
    /// Получить полный путь к папке отчета
    /// </summary>
    /// <returns></returns>
    private string GetReportFullFolderPath()
    {
        // Report subfolder under the procedure folder. CreateFileReport creates this exact path,
        // and GetFullPath uses it as the prefix of the file path, so both always point at the same
        // directory.
        return $@"{_procedureFolderPath}\\ЕФРСБ\";
    }

    private string GetReportFileName()
    {
        // The name holds the debtor name and today's date in the current culture's short date
        // pattern. Two reports for the same debtor on the same day get the same name, and the
        // second overwrites the first through FileMode.Create. A report made on another day gets a
        // new file.
        return $"Подсказка_ЕФРСБ_{_debtorName}_{DateTime.Now.ToShortDateString()}.html";
    }

    /// <summary>
    /// Получить полный путь к файлу отчета
    /// </summary>
    /// <returns></returns>
    public string GetFullPath()
    {
        // Recomputed on every call, including DateTime.Now inside GetReportFileName. A caller that
        // asks for the path after midnight gets a different name from the one CreateFileReport
        // wrote before midnight.
        return $@"{GetReportFullFolderPath()}\{GetReportFileName()}";
    }

    /// <summary>
    /// Создать файл, заполненный отчетом
    /// </summary>
    public bool CreateFileReport(ReportModelEFRSB reportModel)
    {
        // Result flag. It becomes true only after Write returns inside the using blocks.
        // Exceptions raised before that point are caught below and leave it false.
        var flag = false;

        try
        {
            var content = new StringBuilder();
            // The whole page is built in memory before any folder or file is touched. An exception
            // in a section builder therefore creates no folder and no partial file.
            content = HtmlGenerate(reportModel);

            // Same folder path that GetFullPath uses as prefix, so the file below always lands in
            // the directory made here.
            var directoryInfo = new DirectoryInfo(GetReportFullFolderPath());
            // DirectoryInfo.Create also creates any missing parent folders. Without this step,
            // FileStream would fail with a missing-directory exception on the first report for a
            // procedure.
            if (!directoryInfo.Exists) directoryInfo.Create();

            var path = GetFullPath();

            // FileMode.Create truncates an existing file with the same name. This happens on a
            // second run for the same debtor on the same day.
            using (var stream = new FileStream(path, FileMode.Create))
            {
                // Encoding.UTF8 with StreamWriter writes a byte order mark, which agrees with the
                // charset meta tag in the page head. Both tell the browser how to read the
                // Cyrillic text.
                using (var streamWriterMemory = new StreamWriter(stream, Encoding.UTF8))
                {
                    streamWriterMemory.Write(content.ToString());
                    flag = true;
                }
            }

        }
        catch (Exception ex)
        {
            // Only the exception message is shown, in a WPF message box, and the exception is
            // swallowed. The caller sees nothing but a false return, and the UI thread must be
            // able to show a dialog.
            MessageBox.Show(ex.Message);
        }

        return flag;
    }

    /// <summary>
    /// Генерирует html-страницу
    /// </summary>
    /// <returns></returns>
    private static StringBuilder HtmlGenerate(ReportModelEFRSB reportModel)
    {
        // Builds one full document. The head holds the title, the charset meta, the copy script
        // and the styles; the body holds the heading and then the sections for the procedure type.
        var sb = new StringBuilder();

        sb.AppendLine("<html>");
        sb.AppendLine("<head>");
        sb.AppendLine("<title>Сведения для финального отчета на ЕФРСБ</title>");
        sb.AppendLine(@"<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />");
        // The script has to be on the page because every button from GetCopyButton calls copyText
        // by name. The styles that follow give those buttons their size and icon.
        sb.AppendLine(GetReportScriptTag());
        sb.AppendLine(GetReportStyleTag());
        sb.AppendLine("</head>");


        sb.AppendLine("<body style='max-width: 1024px;'>");
        sb.AppendLine("<h2><b>Финальный отчет арбитражного управляющего</b></h2>");

        // Picks the section set. Observation types use LegalEntityReport. Competitive proceedings
        // and absent-debtor types use ArbitrManagerReport. Property realization and deceased
        // debtor use PersonalArbitrManagerReport. Debt restructuring uses BaseMethodReport. Any
        // other type matches no case and there is no default, so the body holds only the heading.
        switch (reportModel.Procedure.ProcedureType)
        {
            case ManagerProcedureType.Observation:
            case ManagerProcedureType.ObservationNew:
            {
                sb.AppendLine(LegalEntityReport(reportModel));
                break;
            }
            case ManagerProcedureType.CompetitiveProceedings:
            case ManagerProcedureType.CompetitiveProceedingsNew:
            case ManagerProcedureType.AbsentDebtor:
            case ManagerProcedureType.AbsentDebtorNew:
            {
                sb.AppendLine(ArbitrManagerReport(reportModel));
                break;
            }
            case ManagerProcedureType.PropertyRealization:
            case ManagerProcedureType.DeceasedDebtor:
            {
                sb.AppendLine(PersonalArbitrManagerReport(reportModel));
                break;
            }
            case ManagerProcedureType.DebtRestructuring:
                // BaseMethodReport leaves out the excluded-assets, subsidiary liability and
                // appraisal blocks that PersonalArbitrManagerReport has. It also passes true to
                // PhysicalCurrentClaims so the footnote names debt restructuring.
                sb.AppendLine(BaseMethodReport(reportModel));
                break;
        }

        sb.AppendLine("</body>");
        sb.AppendLine("</html>");

        return sb;
    }

    /// <summary>
    /// Теги javascript
    /// </summary>
    /// <returns></returns>
    private static string GetReportScriptTag()
    {
        var sb = new StringBuilder();

        sb.AppendLine("<script>");
        // copyText looks up the element by id and puts its textContent in a temporary textarea
        // appended inside that element. It selects the textarea, runs document.execCommand('Copy')
        // and removes the textarea. textContent drops markup, so a value containing <br/> is
        // copied as one run of text without line breaks. With duplicate ids, getElementById
        // returns the first element only.
        sb.AppendLine("function copyText(elementId) { var element = document.getElementById(elementId);var textArea = document.createElement('textarea');textArea.value = element.textContent;element.appendChild(textArea);textArea.select();document.execCommand('Copy');element.removeChild(textArea);}");
        sb.AppendLine("</script>");

        return sb.ToString();
    }

    /// <summary>
    /// Теги стилей
    /// </summary>
    /// <returns></returns>
    private static string GetReportStyleTag()
    {
        var sb = new StringBuilder();

        sb.AppendLine("<style type='text/css'>");
        const string iconCopyBase64 =
            "PHN2ZyB3aWR0aD0iMTYiIGhlaWdodD0iMTYiIHZpZXdCb3g9IjAgMCAxNiAxNiIgZmlsbD0ibm9uZSIgeG1sbnM9Imh0dHA6Ly93d3cudzMub3JnLzIwMDAvc3ZnIj4KPHBhdGggZmlsbC1ydWxlPSJldmVub2RkIiBjbGlwLXJ1bGU9ImV2ZW5vZGQiIGQ9Ik03LjM2ODYgNi44MzMzM0M3LjA5NzMgNi44MzMzMyA2Ljg3NzM4IDcuMDU0MzIgNi44NzczOCA3LjMyNjkyVjEzLjY3MzFDNi44NzczOCAxMy45NDU3IDcuMDk3MyAxNC4xNjY3IDcuMzY4NiAxNC4xNjY3SDEzLjY4NDJDMTMuOTU1NSAxNC4xNjY3IDE0LjE3NTUgMTMuOTQ1NyAxNC4xNzU1IDEzLjY3MzFWNy4zMjY5MkMxNC4xNzU1IDcuMDU0MzIgMTMuOTU1NSA2LjgzMzMzIDEzLjY4NDIgNi44MzMzM0g3LjM2ODZaTTUuMDUyODYgNy4zMjY5MkM1LjA1Mjg2IDYuMDQxOCA2LjA4OTY1IDUgNy4zNjg2IDVIMTMuNjg0MkMxNC45NjMyIDUgMTYgNi4wNDE4IDE2IDcuMzI2OTJWMTMuNjczMUMxNiAxNC45NTgyIDE0Ljk2MzIgMTYgMTMuNjg0MiAxNkg3LjM2ODZDNi4wODk2NSAxNiA1LjA1Mjg2IDE0Ljk1ODIgNS4wNTI4NiAxMy42NzMxVjcuMzI2OTJaIiBmaWxsPSIjMzA3OUU3Ii8+CjxwYXRoIGZpbGwtcnVsZT0iZXZlbm9kZCIgY2xpcC1ydWxlPSJldmVub2RkIiBkPSJNMi4zMTU3OCAxLjgzMzMzQzIuMTg1NSAxLjgzMzMzIDIuMDYwNTYgMS44ODUzNCAxLjk2ODQ0IDEuOTc3OUMxLjg3NjMyIDIuMDcwNDcgMS44MjQ1NiAyLjE5NjAyIDEuODI0NTYgMi4zMjY5MlY4LjY3MzA4QzEuODI0NTYgOC44MDM5OCAxLjg3NjMyIDguOTI5NTMgMS45Njg0NCA5LjAyMjFDMi4wNjA1NiA5LjExNDY2IDIuMTg1NSA5LjE2NjY3IDIuMzE1NzggOS4xNjY2N0gzLjE5NTFDMy42OTg5MyA5LjE2NjY3IDQuMTA3MzYgOS41NzcwNyA0LjEwNzM2IDEwLjA4MzNDNC4xMDczNiAxMC41ODk2IDMuNjk4OTMgMTEgMy4xOTUxIDExSDIuMzE1NzhDMS43MDE2MSAxMSAxLjExMjU5IDEwLjc1NDggMC42NzgzMDcgMTAuMzE4NUMwLjI0NDAyMiA5Ljg4MjA4IDQuMjU4NzJlLTA1IDkuMjkwMjEgNC4yNTg3MmUtMDUgOC42NzMwOFYyLjMyNjkyQzQuMjU4NzJlLTA1IDEuNzA5NzkgMC4yNDQwMjEgMS4xMTc5MiAwLjY3ODMwNyAwLjY4MTU0QzEuMTEyNTkgMC4yNDUxNTcgMS43MDE2MSAwIDIuMzE1NzggMEg4LjYzMTQ0QzkuMjQ1NjEgMCA5LjgzNDYzIDAuMjQ1MTU3IDEwLjI2ODkgMC42ODE1NEMxMC43MDMyIDEuMTE3OTIgMTAuOTQ3MiAxLjcwOTc4IDEwLjk0NzIgMi4zMjY5MkwxMC45NDExIDMuMDgzMzNDMTAuOTQxMSAzLjU4OTU5IDEwLjUzMjcgNCAxMC4wMjg4IDRDOS41MjUwMSA0IDkuMTE2NTggMy41ODk1OSA5LjExNjU4IDMuMDgzMzNMOS4xMjI2NSAyLjMyNjkyQzkuMTIyNjUgMi4xOTYwMiA5LjA3MDkgMi4wNzA0NyA4Ljk3ODc4IDEuOTc3OUM4Ljg4NjY2IDEuODg1MzQgOC43NjE3MSAxLjgzMzMzIDguNjMxNDQgMS44MzMzM0gyLjMxNTc4WiIgZmlsbD0iIzMwNzlFNyIvPgo8L3N2Zz4K";

        // Every button on the page gets a fixed 16 by 16 size and a background image built from
        // the base64 SVG constant as a data URI. The !important flags keep that size even though
        // GetCopyButton puts an &nbsp; inside each button.
        sb.AppendLine(@"button {width: 16px !important;height: 16px !important;cursor: pointer;border: none;transition: 300ms;border-radius: 5px;background: url('data:image/svg+xml;base64," + iconCopyBase64 + @"');}");
        // Hover moves the button down two pixels and adds a shadow as visual feedback. The 300ms
        // transition in the base rule animates the move.
        sb.AppendLine(@"button:hover {transform: translateY(2px);box-shadow: 0px 0px transparent, 0px 5px 10px rgba(0,0,0,0.3);}");
        // While pressed, the button darkens and loses the hover shadow.
        sb.AppendLine(@"button:active {background-color: rgba(0,0,0,0.15);box-shadow: none;}");
        // .copy-area is the class GetStringDataTag puts on every copyable span, so all copyable
        // values appear in this blue and line up with the buttons beside them.
        sb.AppendLine(@".copy-area {color: #3079E7;vertical-align: middle;}");

        sb.AppendLine("</style>");

        return sb.ToString();
    }

    /// <summary>
    /// Тег кнопки копированя
    /// </summary>
    /// <param name="copyElementId"></param>
    /// <returns></returns>
    private static string GetCopyButton(string copyElementId)
    {
        // The id is placed in single quotes inside a JavaScript call, within a double-quoted
        // onclick attribute. Every id built in this class uses only letters, digits, dots and
        // hyphens, so none of them breaks either level of quoting.
        return
            $@"<button title='копировать данные' onclick=""copyText('{copyElementId}')"">&nbsp;</button>";
    }

    /// <summary>
    /// Разметка в виде строки
    /// </summary>
    /// <param name="dataText"></param>
    /// <param name="copyElementId"></param>
    /// <param name="suffix"></param>
    /// <returns></returns>
    private static string GetStringDataTag(string dataText, string copyElementId, string suffix = "")
    {
        var sb = new StringBuilder();

        // dataText goes into the span as markup without encoding. Callers rely on this to add
        // <br/> line breaks, which render on the page but are not part of the copied textContent.
        sb.AppendLine($@"<span class='copy-area' id='{copyElementId}'>{dataText}</span>");

        // The suffix sits after the span, outside the copyable area. Footnote markers such as " *"
        // or " руб. **" are shown but never copied.
        if (!string.IsNullOrEmpty(suffix))
            sb.AppendLine(suffix);

        // No button for null or empty text. The span is still written, so the cell keeps its
        // structure and the id stays on the page.
        if (!string.IsNullOrEmpty(dataText))
            sb.AppendLine(GetCopyButton(copyElementId));

        return sb.ToString();
    }

    /// <summary>
    /// Разметка в виде double
    /// </summary>
    /// <param name="dataValue"></param>
    /// <param name="copyElementId"></param>
    /// <param name="suffix"></param>
    /// <returns></returns>
    private static string GetDoubleDataTag(double dataValue, string copyElementId, string suffix = "")
    {
        // "#,0.00" always prints two decimals, group separators and at least one integer digit,
        // using the current culture's separators. Under en-US, 1234567.5 becomes 1,234,567.50. A
        // zero becomes 0.00, which is not empty, so it still gets a copy button.
        return GetStringDataTag($"{dataValue:#,0.00}", copyElementId, suffix);
    }

    /// <summary>
    /// Разметка в виде decimal
    /// </summary>
    /// <param name="dataValue"></param>
    /// <param name="copyElementId"></param>
    /// <param name="suffix"></param>
    /// <returns></returns>
    private static string GetDecimalDataTag(decimal dataValue, string copyElementId, string suffix = "")
    {
        // Same format for decimal values. Creditor and current claim sums come through here, so
        // they look the same as the double totals from the item lists.
        return GetStringDataTag($"{dataValue:#,0.00}", copyElementId, suffix);
    }

    /// <summary>
    /// Генерирует отчет для юр.лица
    /// </summary>
    /// <param name="reportModel"></param>
    /// <returns></returns>
    private static string LegalEntityReport(ReportModelEFRSB reportModel)
    {
        // Section list for observation types. It has no excluded-assets, subsidiary or appraisal
        // blocks, and CurrentClaims gets its default false, which selects the general reward
        // footnote.
        var sb = new StringBuilder();

        sb.AppendLine(EntityDebtorInfo(reportModel));
        sb.AppendLine(ManagerInfo(reportModel.Manager));
        // Passing null explicitly selects the two-argument ProcedureInfo overload. With only one
        // argument, C# overload resolution would pick the one-parameter overload, which needs no
        // default value.
        sb.AppendLine(ProcedureInfo(reportModel.Procedure, null));
        sb.AppendLine(BankruptcyFilingInfo());
        sb.AppendLine(ComplaintInfo(reportModel.Complaints));
        sb.AppendLine(BalanceInfo(reportModel.Procedure));
        sb.AppendLine(InventoryInfo(reportModel.Procedure, reportModel.ItemList));
        sb.AppendLine(PropertyByItemList(reportModel.ItemList));
        // IsBuilder switches CreditorClaims to the layout in which Queue 10 claims fill the
        // third-queue block and Queue 3 claims move to an added fourth-queue block.
        sb.AppendLine(CreditorClaims(reportModel.CreditorClaims, reportModel.EntityDebtor.IsBuilder));
        sb.AppendLine(CurrentClaims(reportModel.CurrentClaims));

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует отчет для ФУ
    /// </summary>
    /// <param name="reportModel"></param>
    /// <returns></returns>
    private static string ArbitrManagerReport(ReportModelEFRSB reportModel)
    {
        // Used for competitive proceedings and absent-debtor types. It adds CostExcludedAssets,
        // SubsidiaryInfo and PropertyAppraisal over ItemList to the observation layout. It passes
        // true to CurrentClaims so the first footnote refers to the competitive proceedings
        // reward.
        var sb = new StringBuilder();

        sb.AppendLine(EntityDebtorInfo(reportModel));
        sb.AppendLine(ManagerInfo(reportModel.Manager));
        sb.AppendLine(ProcedureInfo(reportModel.Procedure, null));
        sb.AppendLine(BankruptcyFilingInfo());
        sb.AppendLine(ComplaintInfo(reportModel.Complaints));
        sb.AppendLine(BalanceInfo(reportModel.Procedure));
        sb.AppendLine(InventoryInfo(reportModel.Procedure, reportModel.ItemList));
        sb.AppendLine(CostExcludedAssets(reportModel.ItemList));
        sb.AppendLine(SubsidiaryInfo(reportModel.Subsidiaries));
        sb.AppendLine(PropertyAppraisal(reportModel.ItemList, reportModel.Procedure));
        sb.AppendLine(PropertyByItemList(reportModel.ItemList));
        sb.AppendLine(CreditorClaims(reportModel.CreditorClaims, reportModel.EntityDebtor.IsBuilder));
        sb.AppendLine(CurrentClaims(reportModel.CurrentClaims, true));

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует отчет для ФЛ
    /// </summary>
    /// <param name="reportModel"></param>
    /// <returns></returns>
    private static string PersonalArbitrManagerReport(ReportModelEFRSB reportModel)
    {
        // Citizen layout built on PhysicalItemList and PhysicalDebtor. ProcedureFinish is passed
        // to both ProcedureInfo and CourtActForBankruptcy, so a finished procedure shows its
        // finish date and an added court-act block at the end.
        var sb = new StringBuilder();

        sb.AppendLine(PhysicalDebtorInfo(reportModel));
        sb.AppendLine(ManagerInfo(reportModel.Manager));
        sb.AppendLine(ProcedureInfo(reportModel.Procedure, reportModel.ProcedureFinish));
        sb.AppendLine(BankruptcyFilingInfo());
        sb.AppendLine(ComplaintInfo(reportModel.Complaints));
        // Property also appends the PropertySevered block. Two item tables therefore follow the
        // complaints before the balance block.
        sb.AppendLine(Property(reportModel.PhysicalItemList));
        sb.AppendLine(BalanceInfo(reportModel.Procedure, reportModel.PhysicalItemList));
        sb.AppendLine(InventoryInfo(reportModel.Procedure, reportModel.PhysicalItemList));
        sb.AppendLine(CostExcludedAssets(reportModel.PhysicalItemList));
        // true makes SubsidiaryInfo print its "не подавалась" text whatever the Subsidiaries list
        // holds.
        sb.AppendLine(SubsidiaryInfo(reportModel.Subsidiaries, true));
        sb.AppendLine(PropertyAppraisal(reportModel.PhysicalItemList, reportModel.Procedure));
        sb.AppendLine(PropertyByPhysicalItemList(reportModel.PhysicalItemList));
        // false here means the builder-only queue layout never applies to a citizen debtor.
        sb.AppendLine(CreditorClaims(reportModel.CreditorClaims, false));
        sb.AppendLine(PhysicalCurrentClaims(reportModel.CurrentClaims, false));
        sb.AppendLine(CourtActForBankruptcy(reportModel.Procedure, reportModel.ProcedureFinish));

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует отчет для ФЛ
    /// </summary>
    /// <param name="reportModel"></param>
    /// <returns></returns>
    private static string BaseMethodReport(ReportModelEFRSB reportModel)
    {
        // Same order as PersonalArbitrManagerReport without three blocks. Because the type is
        // DebtRestructuring, CourtActForBankruptcy prints the debt restructuring heading when a
        // finish exists.
        var sb = new StringBuilder();

        sb.AppendLine(PhysicalDebtorInfo(reportModel));
        sb.AppendLine(ManagerInfo(reportModel.Manager));
        sb.AppendLine(ProcedureInfo(reportModel.Procedure, reportModel.ProcedureFinish));
        sb.AppendLine(BankruptcyFilingInfo());
        sb.AppendLine(ComplaintInfo(reportModel.Complaints));
        sb.AppendLine(Property(reportModel.PhysicalItemList));
        sb.AppendLine(BalanceInfo(reportModel.Procedure, reportModel.PhysicalItemList));
        sb.AppendLine(InventoryInfo(reportModel.Procedure, reportModel.PhysicalItemList));
        sb.AppendLine(PropertyByPhysicalItemList(reportModel.PhysicalItemList));
        sb.AppendLine(CreditorClaims(reportModel.CreditorClaims, false));
        sb.AppendLine(PhysicalCurrentClaims(reportModel.CurrentClaims, true));
        sb.AppendLine(CourtActForBankruptcy(reportModel.Procedure, reportModel.ProcedureFinish));

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует блок данные о должнике для юр.лиц
    /// </summary>
    /// <returns></returns>
    private static string EntityDebtorInfo(ReportModelEFRSB reportModel)
    {
        // Name, address, OGRN, INN and case number are interpolated as plain text with no copy
        // buttons. A null property becomes an empty cell, because interpolating null yields an
        // empty string.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ДОЛЖНИК</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;'><b>Наименование</b></td>");
        sb.AppendLine($"<td style='width: 70%;'>{reportModel.EntityDebtor.ShortName}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Адрес</b></td>");
        sb.AppendLine($"<td>{reportModel.EntityDebtor.Address}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>ОГРН</b></td>");
        sb.AppendLine($"<td>{reportModel.EntityDebtor.OGRN}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>ИНН</b></td>");
        sb.AppendLine($"<td>{reportModel.EntityDebtor.INN}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Номер дела</b></td>");
        sb.AppendLine($"<td>{reportModel.Procedure.CaseNumber}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует блок данные о должнике для физ.лиц
    /// </summary>
    /// <returns></returns>
    private static string PhysicalDebtorInfo(ReportModelEFRSB reportModel)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ДОЛЖНИК</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;'><b>ФИО</b></td>");
        sb.AppendLine($"<td style='width: 70%;'>{reportModel.PhysicalDebtor.FIO}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Место жительства </b></td>");
        // The residence cell is left blank only for a deregistered debtor in a deceased-debtor
        // procedure. Every other case shows the stored address.
        if (reportModel.Procedure.ProcedureType == ManagerProcedureType.DeceasedDebtor &&
            reportModel.PhysicalDebtor.Deregistred)
        {
            sb.AppendLine("<td></td>");
        }
        else
        {
            sb.AppendLine($"<td>{reportModel.PhysicalDebtor.Address}</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>ИНН </b></td>");
        sb.AppendLine($"<td>{reportModel.PhysicalDebtor.INN}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>СНИЛС</b></td>");
        sb.AppendLine($"<td>{reportModel.PhysicalDebtor.SNILS}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<td><b>ОГРНИП</b></td>");
        sb.AppendLine($"<td>{reportModel.PhysicalDebtor.OGRNIP}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Номер дела</b></td>");
        sb.AppendLine($"<td>{reportModel.Procedure.CaseNumber}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует блок информация о деле
    /// </summary>
    /// <param name="procedure"></param>
    /// <returns></returns>
    private static string ProcedureInfo(ProcedureInfo procedure)
    {
        // Two-row table of court and case number, both written as plain text without copy buttons.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ДЕЛО</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;'><b>Арбитражный суд/СОЮ </b></td>");
        sb.AppendLine($"<td style='width: 70%;'>{procedure.Court}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Номер дела</b></td>");
        sb.AppendLine($"<td>{procedure.CaseNumber}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует блок данные об АУ
    /// </summary>
    /// <param name="manager"></param>
    /// <returns></returns>
    private static string ManagerInfo(ManagerInfo manager)
    {
        // Only the postal address and the e-mail go through GetStringDataTag with fixed ids, so
        // they are the only values here that can be copied. An empty value gets no button. The
        // full name is plain text.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ПУБЛИКАТОР</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;'><b>Арбитражный управляющий</b></td>");
        sb.AppendLine($"<td style='width: 70%;'>{manager.FullName}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Адрес для корреспонденции</b></td>");
        sb.AppendLine("<td>");
        sb.AppendLine(GetStringDataTag(manager.PostAddress, "Manager.PostAddress"));
        sb.AppendLine("</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>E-mail</b></td>");
        sb.AppendLine($"<td>{GetStringDataTag(manager.Email, "Manager.Email")}</td>");
        sb.AppendLine("<tr/>");

        sb.AppendLine("</table>");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует блок информация о процедуре
    /// </summary>
    /// <param name="procedure"></param>
    /// <param name="managerProcedureFinishModel"></param>
    /// <returns></returns>
    private static string ProcedureInfo(ProcedureInfo procedure,
        ManagerProcedureFinishModel? managerProcedureFinishModel = null)
    {
        // Wraps the main procedure table. Only when ProcedureContinueHistory has at least one
        // entry does it add a break and the extension table. Any() is called on the history
        // directly, so a null history throws here.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>СВЕДЕНИЯ О ПРОЦЕДУРЕ</b><br/>");
        sb.AppendLine(ProcedureInfoTableTag(procedure, managerProcedureFinishModel));
        if (procedure.ProcedureContinueHistory.Any())
        {
            sb.AppendLine("<br/>");
            sb.AppendLine(ProcedureContinueTag(procedure));
        }
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Таблица сведения о процедуре
    /// </summary>
    /// <param name="procedure"></param>
    /// <param name="managerProcedureFinishModel"></param>
    /// <returns></returns>
    private static string ProcedureInfoTableTag(ProcedureInfo procedure,
        ManagerProcedureFinishModel? managerProcedureFinishModel = null)
    {
        // Rows in order: type name, manager approval date, start publication, start date, an
        // always-empty end-publication row, and the finish date. The dates use the culture's short
        // date pattern, except those from the finish model, which use the fixed dd.MM.yyyy
        // pattern.
        var sb = new StringBuilder();

        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;'><b>Тип процедуры</b></td>");
        sb.AppendLine($"<td style='width: 70%;'>{procedure.ProcedureName}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Дата утверждения АУ</b></td>");
        // Each date goes through GetStringDataTag with its own fixed id, so each one gets its own
        // copy button.
        sb.AppendLine($"<td>{GetStringDataTag(procedure.ManagerAssignDate.ToShortDateString(), "Procedure.ManagerAssign")}</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        // Only the row label depends on the type. Absent-debtor types and any type not listed fall
        // to the default, which has the same text as competitive proceedings.
        switch (procedure.ProcedureType)
        {
            case ManagerProcedureType.Observation:
            case ManagerProcedureType.ObservationNew:
                sb.AppendLine("<td><b>Сообщение о введении наблюдения</b></td>");
                break;
            case ManagerProcedureType.CompetitiveProceedings:
            case ManagerProcedureType.CompetitiveProceedingsNew:
                sb.AppendLine("<td><b>Сообщение о введении конкурсного производства</b></td>");
                break;
            case ManagerProcedureType.DeceasedDebtor:
            case ManagerProcedureType.PropertyRealization:
                sb.AppendLine("<td><b>Сообщение о введении реализации имущества</b></td>");
                break;
            case ManagerProcedureType.DebtRestructuring:
                sb.AppendLine("<td><b>Сообщение о введении реструктуризации долгов гражданина</b></td>");
                break;
            default:
                sb.AppendLine("<td><b>Сообщение о введении конкурсного производства</b></td>");
                break;
        }
        // A null or empty publication number leaves the whole cell empty. The publication date is
        // then not shown either, even when it is set.
        if(string.IsNullOrEmpty(procedure.PublicationNumber))
        {
            sb.AppendLine("<td></td>");
        }
        else
        {
            // Number and date are separate copyable spans in one cell, each with its own button
            // and id.
            sb.AppendLine($"<td>№{GetStringDataTag(procedure.PublicationNumber, "Procedure.PublicationNumber")} от {GetStringDataTag(procedure.PublicationDate.ToShortDateString(), "Procedure.PublicationDate")} г.</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Дата начала</b></td>");
        sb.AppendLine("<td>");
        sb.AppendLine(GetStringDataTag(procedure.StartDate.ToShortDateString(), "Procedure.StartDate"));
        sb.AppendLine("</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Сообщение об окончании процедуры</b></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td><b>Дата окончания</b></td>");
        sb.AppendLine("<td>");
        // With no finish model, or an Active one, the planned FinishDate is shown. Otherwise
        // ResolutionDate wins over CourtDate. For example, an unset ResolutionDate and a set
        // CourtDate shows the court date. With both unset, the cell holds an empty span with no
        // button.
        if (managerProcedureFinishModel == null || managerProcedureFinishModel.ProcedureFinishStatus == ProcedureFinishStatus.Active)
        {
            sb.AppendLine(GetStringDataTag(procedure.FinishDate.ToShortDateString(), "Procedure.FinishDate"));
        }
        else
        {
            var dateFinish = string.Empty;
            // default(DateTime) is DateTime.MinValue and serves as the "not set" value for both
            // finish-model dates.
            if (managerProcedureFinishModel.ResolutionDate != default)
            {
                dateFinish = managerProcedureFinishModel.ResolutionDate.ToString("dd.MM.yyyy");
            }
            else if (managerProcedureFinishModel.CourtDate != default)
            {
                dateFinish = managerProcedureFinishModel.CourtDate.ToString("dd.MM.yyyy");
            }

            sb.AppendLine(GetStringDataTag(dateFinish, "Procedure.FinishDate"));
        }
        sb.AppendLine("</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");

        return sb.ToString();
    }

    /// <summary>
    /// Таблица изменения сроков процедуры
    /// </summary>
    /// <param name="procedure"></param>
    /// <returns></returns>
    private static string ProcedureContinueTag(ProcedureInfo procedure)
    {
        // One row per entry, in the order of ProcedureContinueHistory. The counter gives each
        // row's pair of ids a numeric suffix, such as pc-court-date-0 and pc-procedure-date-0 for
        // the first row, so the ids stay unique across rows.
        var sb = new StringBuilder();

        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 40%;text-align: center;'><b>Изменения сроков процедуры</b></td>");
        sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Дата решения</b></td>");
        sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Дата окончания</b></td>");
        sb.AppendLine("</tr>");

        var index = 0;

        foreach (var procedureContinue in procedure.ProcedureContinueHistory)
        {
            var courtDocDate = procedureContinue.CourtDocDate;
            var resolutionDate = procedureContinue.ResoluteDate;
            var procedureContinueDate = procedureContinue.ProcedureContinueDate;
            var dateValue = string.Empty;

            // The court document date is preferred. The resolution date is used only when the
            // court document date is null. If both are null, dateValue stays empty.
            if (courtDocDate is not null) dateValue = courtDocDate.Value.ToShortDateString();
            else if (resolutionDate is not null) dateValue = resolutionDate.Value.ToShortDateString();
            var courtDateIndexView = $"pc-court-date-{index}";
            var finishDateIndexView = $"pc-procedure-date-{index}";
            // Starts as the dash placeholder and becomes a copyable span only when a date was
            // found. This is why the centering choice below tests the same dateValue.
            var emptyCheckDate = EmptyValueMark;
            if (!string.IsNullOrEmpty(dateValue))
            {
                emptyCheckDate = GetStringDataTag(dateValue, courtDateIndexView);
            }
            // ProcedureContinueDate is formatted directly with ToShortDateString. It is therefore
            // a non-nullable DateTime, present for every entry, and always gets a copyable span.
            var procedureDate = GetStringDataTag(procedureContinueDate.ToShortDateString(), finishDateIndexView);

            sb.AppendLine("<tr>");
            sb.AppendLine($"<td>Продление</td>");
            // Only the placeholder dash is centered. A real date keeps the default alignment so
            // its span and button line up like the other cells.
            if (string.IsNullOrEmpty(dateValue))
            {
                sb.AppendFormat(@"<td style='text-align: center;'>{0}</td>", emptyCheckDate).AppendLine();
            }
            else
            {
                sb.AppendFormat(@"<td>{0}</td>", emptyCheckDate).AppendLine();
            }
            sb.AppendFormat(@"<td>{0}</td>", procedureDate).AppendLine();

            sb.AppendLine("</tr>");

            index++;
        }

        sb.AppendLine("</table>");

        return sb.ToString();
    }

    /// <summary>
    /// Генерирует блок данные о подаче заявления о банкротсве
    /// </summary>
    /// <returns></returns>
    private static string BankruptcyFilingInfo()
    {
        // Takes no data. Every report gets the same header rows with empty value rows for the
        // counts and details of challenged transactions.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ЗАЯВЛЕНИЯ О ПРИЗНАНИИ СДЕЛОК НЕДЕЙСТВИТЕЛЬНЫМИ И ОБ ОСПАРИВАНИИ СДЕЛОК</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 33%;text-align: center;'><b>Количество принятых заявлений о признании сделок должника недействительными, поданных в суд в соответствии с главой III.1 Федерального закона \"О несостоятельности (банкротстве)\"</b></td>");
        sb.AppendLine("<td style='width: 33%;text-align: center;'><b>Количество рассмотренных заявлений о признании сделок должника недействительными, поданных в суд в соответствии с главой III.1 Федерального закона \"О несостоятельности (банкротстве)\"</b></td>");
        sb.AppendLine("<td style='width: 33%;text-align: center;'><b>Количество удовлетворенных заявлений о признании сделок должника недействительными, поданных в суд в соответствии с главой III.1 Федерального закона \"О несостоятельности (банкротстве)\"</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        // The &nbsp; gives the empty row a height in browsers that collapse rows with only empty
        // cells.
        sb.AppendLine("<td>&nbsp;</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("<br/>");

        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 16%;text-align: center;'><b>Заявление</b></td>");
        sb.AppendLine("<td style='width: 16%;text-align: center;'><b>Подано</b></td>");
        sb.AppendLine("<td style='width: 16%;text-align: center;'><b>Рассмотрено</b></td>");
        sb.AppendLine("<td style='width: 16%;text-align: center;'><b>Результат</b></td>");
        sb.AppendLine("<td style='width: 16%;text-align: center;'><b>Обжалование</b></td>");
        sb.AppendLine("<td style='width: 16%;text-align: center;'><b>Комментарий</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>&nbsp;</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("</div><br/>");


        return sb.ToString();
    }

    /// <summary>
    /// Генерирует блок жалоб за процедуру
    /// </summary>
    /// <param name="complaintInfos"></param>
    /// <returns></returns>
    private static string ComplaintInfo(List<ComplaintInfo> complaintInfos)
    {
        // The considered-complaints count is the size of the whole list, shown with a copy button.
        // Zero is included, since "0" is not empty. The satisfied count cell stays blank.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ЖАЛОБЫ НА ДЕЯТЕЛЬНОСТЬ АРБИТРАЖНОГО УПРАВЛЯЮЩЕГО</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 50%;text-align: center;'><b>Количество рассмотренных жалоб на действие или бездействие АУ</b></td>");
        sb.AppendLine("<td style='width: 50%;text-align: center;'><b>Количество удовлетворенных жалоб на действие или бездействие АУ</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='text-align: center;'>");
        sb.AppendLine(GetStringDataTag(complaintInfos.Count.ToString(), "Complaint.Count"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("<br/>");

        // The detail table goes inside the same div, below the counts.
        sb.AppendLine(ComplaintInfoTableTag(complaintInfos));

        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Таблица сведенями жалоб за процедуру
    /// </summary>
    /// <param name="complaintInfos"></param>
    /// <returns></returns>
    private  static string ComplaintInfoTableTag(List<ComplaintInfo> complaintInfos)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 11%;text-align: center;'><b>Дата подачи жалобы</b></td>");
        sb.AppendLine("<td style='width: 10%;text-align: center;'><b>Получатель</b></td>");
        sb.AppendLine("<td style='width: 44%;text-align: center;'><b>Суть жалобы</b></td>");
        sb.AppendLine("<td style='width: 5%;text-align: center;'><b>Результат</b></td>");
        sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Комментарий</b></td>");
        sb.AppendLine("</tr>");

        // An empty list still gets one blank row, so the header never stands alone.
        if (complaintInfos.Count == 0)
        {
            sb.AppendLine("<tr>");
            sb.AppendLine("<td>&nbsp;</td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("</tr>");
        }
        else
        {
            foreach (var complaint in complaintInfos)
            {
                // IndexOf gives the entry's position in the list for the ids. An entry equal to an
                // earlier one gets the earlier index, and so the same ids.
                var currentIndex = complaintInfos.IndexOf(complaint);

                sb.AppendLine("<tr>");
                // FilingDate is a string used as is. An empty value gives no button.
                sb.AppendLine($"<td>{GetStringDataTag(complaint.FilingDate, $"Complaint.{currentIndex}.FilingDate")}</td>");
                sb.AppendLine($"<td>{complaint.Court}</td>");
                sb.AppendLine("<td>");
                // Content and Qualification are joined with a space. The cell is skipped only when
                // the result is whitespace. For example, Content "A" with a null Qualification
                // gives "A " with a button.
                var complaintEssence = $"{complaint.Content} {complaint.Qualification}";
                if (!string.IsNullOrWhiteSpace(complaintEssence))
                    sb.AppendLine(
                        GetStringDataTag(complaintEssence, $"Complaint.{currentIndex}.EssenceComplaint"));
                sb.AppendLine("</td>");
                // Result column is left blank for every complaint.
                sb.AppendLine("<td></td>");
                sb.AppendLine("<td>");
                // The text is built when either field has content. Its fixed label is always
                // included, so a complaint with only DecisionTaken still shows the revision label
                // with nothing after it. The <br/> tags render as line breaks but are not copied.
                if (!string.IsNullOrWhiteSpace(complaint.DecisionTaken) || !string.IsNullOrWhiteSpace(complaint.InformationRevision))
                {
                    var informationRevision =
                        $"{complaint.DecisionTaken} <br/>Сведения о пересмотре: <br/>{complaint.InformationRevision}";
                    sb.AppendLine(
                        GetStringDataTag(informationRevision, $"Complaint.{currentIndex}.InformationRevision"));
                }
                sb.AppendLine("</td>");
                sb.AppendLine("</tr>");
            }
        }

        sb.AppendLine("</table>");
        return sb.ToString();
    }

    /// <summary>
    /// Баланс с датой последнего отчетного периода
    /// </summary>
    /// <param name="procedure"></param>
    /// <returns></returns>
    private static string BalanceInfo(ProcedureInfo procedure)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>БАЛАНС (НА ПОСЛЕДНЮЮ ОТЧЕТНУЮ ДАТУ, ПРЕДШЕСТВУЮЩУЮ ДАТЕ НАЧАЛА ПРОЦЕДУРЫ)</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Наименование показателя</b></td>");
        sb.AppendLine("<td style='width: 70%;'></td>");
        sb.AppendLine("</tr>");

        // DateTime.MinValue marks a missing financial analysis. The cells then show only the * and
        // ** markers, with no values and no buttons.
        if (procedure.FinanalizEndDate == DateTime.MinValue)
        {
            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Дата</td>");
            sb.AppendLine("<td>*</td>");
            sb.AppendLine("</tr>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Сумма, руб.</td>");
            sb.AppendLine("<td>**</td>");
            sb.AppendLine("</tr>");
        }
        else
        {
            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Дата</td>");
            sb.AppendLine("<td>");
            // The " *" suffix ties the date to the first footnote and stays outside the copied
            // text.
            sb.AppendLine(GetStringDataTag(procedure.FinanalizEndDate.ToShortDateString(), "Procedure.FinanalizEndDate", " *"));
            sb.AppendLine("</td>");
            sb.AppendLine("</tr>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Сумма, руб.</td>");
            sb.AppendLine("<td>");
            // FinanalizTotalSum is a double, so GetDoubleDataTag formats it. The " руб. **" suffix
            // is shown but not copied.
            sb.AppendLine(GetDoubleDataTag(procedure.FinanalizTotalSum, "Procedure.FinanalizTotalSum", " руб. **"));
            sb.AppendLine("</td>");
            sb.AppendLine("</tr>");
        }

        sb.AppendLine("</table>");
        sb.AppendLine("* Дата бухгалтерского баланса за последний отчетный период из Финанализа на последнюю дату, размещенного в разделе Анализ");
        sb.AppendLine("<br/>");
        sb.AppendLine("** Сумма внеоборотных и оборотных активов из баланса за последний отчетный период из Финанализа на последнюю дату, размещенного в разделе Анализ");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Блок Баланс(на последнюю отчетную дату, предшествующую дате начала процедуры)
    /// (ФЛ-тип банкротства)
    /// </summary>
    /// <param name="procedure"></param>
    /// <param name="physicalItemList"></param>
    /// <returns></returns>
    private static string BalanceInfo(ProcedureInfo procedure, List<PhysicalItemListInfo> physicalItemList)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>БАЛАНС (на последнюю отчетную дату, предшествующую дате начала процедуры)</b>");
        sb.AppendLine("<br/><br/>");
        sb.AppendLine("<b>Предположительная стоимость имущества (в случае отсутствия данных бухгалтерской отчетности)</b><br/>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Наименование показателя</b></td>");
        sb.AppendLine("<td style='width: 70%;'></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Дата</td>");
        sb.AppendLine("<td>");
        // The date is not stored but derived: the last day of the year before the procedure start.
        // A start anywhere in year Y gives 31 December of Y-1, printed in the culture's short date
        // pattern.
        var defaultFinanalizEndDate = new DateTime(procedure.StartDate.Year - 1, 12, 31);
        sb.AppendLine(GetStringDataTag(defaultFinanalizEndDate.ToShortDateString(), "Procedure.BalanceDate"));
        sb.AppendLine("</td>");
        sb.AppendLine("</tr>");

        // Sums GetFormulaMassSummand over items without IsNotIncluded; IsExcluded items still
        // count. For example, a personal cash item with DeterminedByAUSum 0 and AcquisitionSum
        // 1000 adds 1000, and a non-personal Current item with ResidualSum 300 adds 300, for a
        // total of 1300.
        var balanceSum = physicalItemList.Where(x => !x.IsNotIncluded).Sum(x => GetFormulaMassSummand(x));

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Сумма, руб.</td>");
        sb.AppendLine("<td>");
        sb.AppendLine(GetDoubleDataTag(balanceSum, "Balance.PhysicalItemList.BalanceSum", " руб. *"));
        sb.AppendLine("</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        // Only the first footnote line depends on the type. The remaining lines after this branch
        // are the same for every citizen procedure.
        if (procedure.ProcedureType == ManagerProcedureType.DebtRestructuring)
        {
            sb.AppendLine("*Сумма стоимости всего имущества, в том числе исключенного из конкурсной массы.<br/>");
            sb.AppendLine("Для имущества должника, внесенного в раздел Имущество гражданина, учитывается стоимость, определенная финансовым управляющим, если данное поле не заполнено, то стоимость приобретения. <br/>");
        }
        else
        {
            sb.AppendLine("*Для имущества должника, внесенного в раздел Имущество гражданина, учитывается стоимость, определенная финансовым управляющим, если данное поле не заполнено, то стоимость приобретения. <br/>");
        }
        sb.AppendLine("Для имущества должника, внесенного в раздел Все одним списком/Все по группам, учитывается рыночная стоимость, если данное поле не заполнено, то остаточная стоимость. <br/>");
        sb.AppendLine("Денежные средства в иностранной валюте не учитываются при расчете суммы. <br/>");
        sb.AppendLine("Также при расчете суммы не учитывается стоимость имущества, у которого установлена галочка «Объект не включен в конкурсную массу».");

        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Value of one citizen item in the balance and inventory totals. Personal cash, other
    /// securities and receivables take DeterminedByAUSum, or AcquisitionSum when that is exactly 0.
    /// Movable property takes ResidualSum, and other personal groups take DeterminedByAUSum.
    /// Non-personal Non_Current and Current items take ResidualSum, and the rest take AssessedSum,
    /// or ResidualSum when AssessedSum is 0.
    /// </summary>
    private static double GetFormulaMassSummand(PhysicalItemListInfo item)
    {
        if (item.IsPersonal)
        {
            switch (DBCommon.GetPersonalItemGroup(item.ItemTypeId))
            {
                case SystemPersonalItemGroups.Cash:
                case SystemPersonalItemGroups.OtherSecurities:
                case SystemPersonalItemGroups.Receivables:
                    // The fallback applies only when the manager sum is exactly 0. For example, 0
                    // with an acquisition sum of 50 000 gives 50 000, and 40 000 gives 40 000
                    // whatever the acquisition sum.
                    return item.DeterminedByAUSum == 0 ? item.AcquisitionSum : item.DeterminedByAUSum;
                case SystemPersonalItemGroups.MovableProperty:
                    return item.ResidualSum;
                default:
                    return item.DeterminedByAUSum;
            }
        }

        if (item.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.Non_Current) ||
            item.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.Current))
        {
            return item.ResidualSum;
        }

        // Items of this group get the same assessed-or-residual result as the final return.
        if (item.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.ItemNotInMassOnAssessedValue))
        {
            return item.AssessedSum == 0 ? item.ResidualSum : item.AssessedSum;
        }
        
        return item.AssessedSum == 0 ? item.ResidualSum : item.AssessedSum;
    }

    /// <summary>
    /// Блок Инвентаризация имущества проведена(Юр-лицо)
    /// </summary>
    /// <param name="procedure"></param>
    /// <param name="itemList"></param>
    /// <returns></returns>
    private static string InventoryInfo(ProcedureInfo procedure, List<ItemListInfo> itemList)
    {
        // An empty InventoryData means no inventory was held. The block then shows a single text
        // line with no table and no footnotes.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ИНВЕНТАРИЗАЦИЯ</b>");

        if(string.IsNullOrEmpty(procedure.InventoryData))
        {
            sb.AppendLine("<br/>В ходе процедуры не проводилась");
        }
        else
        {
            // Drops only items that are both in the ItemNotInMassOnAssessedValue group and
            // IsNotIncluded. Every other item adds its BalanceSum, excluded ones included.
            var balanceSum = itemList
                .Where(x => x.ItemTypeId != DBCommon.GetGuid(SystemItemGroups.ItemNotInMassOnAssessedValue) || !x.IsNotIncluded)
                .Sum(x => x.BalanceSum);

            sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td style='width: 30%;'>Дата окончания</td>");
            sb.AppendLine("<td style='width: 70%;'>");
            sb.AppendLine(GetStringDataTag(procedure.InventoryData, "Procedure.InventoryData", " *"));
            sb.AppendLine("</td>");
            sb.AppendLine("</tr>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Сумма (итоговая), руб. </td>");
            sb.AppendLine("<td>");
            // A zero or negative total leaves the sum cell empty. The same test below drops the **
            // footnote, while the * footnote is always written.
            if (balanceSum > 0)
            {
                sb.AppendLine(GetDoubleDataTag(balanceSum, "ItemList.BalanceSum", " **"));
            }
            sb.AppendLine("</td>");
            sb.AppendLine("</tr>");

            sb.AppendLine("</table>");
            sb.AppendLine("* Информация из поля «Инвентаризация имущества проведена» с вкладки Дополнительно из Свойств процедуры");
            if (balanceSum > 0)
            {
                sb.AppendLine("<br/>");

                // The ** footnote names the source section by type: observation types point to the
                // competitive mass section, and the rest point to the manager's report section.
                if (procedure.ProcedureType == ManagerProcedureType.Observation || procedure.ProcedureType == ManagerProcedureType.ObservationNew)
                    sb.AppendLine("**Сумма балансовой стоимости всего имущества, включенного и исключенного из конкурсной массы, отраженного в разделе Конкурсная масса");
                else
                    sb.AppendLine("** Сумма балансовой стоимости всего имущества, включенного и исключенного из конкурсной массы, отраженного в разделе «Сведения о сформированной конкурсной массе, в том числе о ходе и об итогах описи имущества должника, о ходе и результатах оценки имущества должника» в Отчете конкурсного управляющего");
            }
        }
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Блок Инвентаризация имущества проведена(Физ-лицо)
    /// </summary>
    /// <param name="procedure"></param>
    /// <param name="itemList"></param>
    /// <returns></returns>
    private static string InventoryInfo(ProcedureInfo procedure, List<PhysicalItemListInfo> itemList)
    {
        // Uses the same filter and GetFormulaMassSummand as BalanceInfo for citizens, so the two
        // totals always match. Unlike the legal-entity overload, the sum is shown even when it is
        // 0.00.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ИНВЕНТАРИЗАЦИЯ</b>");

        if(string.IsNullOrEmpty(procedure.InventoryData))
        {
            sb.AppendLine("<br/>В ходе процедуры не проводилась");
        }
        else
        {
            var balanceSum = itemList.Where(x => !x.IsNotIncluded).Sum(x => GetFormulaMassSummand(x));

            sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td style='width: 30%;'>Дата окончания</td>");
            sb.AppendLine("<td style='width: 70%;'>");
            sb.AppendLine(GetStringDataTag(procedure.InventoryData, "Procedure.InventoryData", " *"));
            sb.AppendLine("</td>");
            sb.AppendLine("</tr>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Сумма (итоговая), руб. </td>");
            sb.AppendLine("<td>");
            sb.AppendLine(GetDoubleDataTag(balanceSum, "Inventory.PhysicalItemList.BalanceSum", " руб. **"));
            sb.AppendLine("</td>");
            sb.AppendLine("</tr>");

            sb.AppendLine("</table>");
            sb.AppendLine("* Информация из поля «Инвентаризация имущества проведена» с вкладки Дополнительно из Свойств процедуры. <br/>");
            sb.AppendLine("** Сумма стоимости всего имущества, в том числе исключенного из конкурсной массы. <br/>");
            sb.AppendLine("Для имущества должника, внесенного в раздел Имущество гражданина, учитывается стоимость, определенная финансовым управляющим, если данное поле не заполнено, то стоимость приобретения. <br/>");
            sb.AppendLine("Для имущества должника, внесенного в раздел Все одним списком/Все по группам, учитывается рыночная стоимость, если данное поле не заполнено, то остаточная стоимость. <br/>");
            sb.AppendLine("Денежные средства в иностранной валюте не учитываются при расчете итоговой суммы. <br/>");
            sb.AppendLine("Также при расчете итоговой суммы не учитывается стоимость имущества, у которого установлена галочка «Объект не включен в конкурсную массу».");

        }

        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Блок Стоимость активов, не включенных в конкурсную массу
    /// </summary>
    /// <param name="itemList"></param>
    /// <returns></returns>
    private static string CostExcludedAssets(List<ItemListInfo> itemList)
    {
        // Sums BalanceSum over items flagged IsExcluded. With none, the block shows 0.00 with a
        // copy button.
        var sb = new StringBuilder();
        sb.AppendLine("<div>");
        sb.AppendLine("<b>СТОИМОСТЬ АКТИВОВ, НЕ ВКЛЮЧЕННЫХ В КОНКУРСНУЮ МАССУ</b><br/>");
        sb.AppendLine("Составляют, ");

        var balanceSum = itemList.Where(x => x.IsExcluded).Sum(x => x.BalanceSum);

        sb.AppendLine(GetDoubleDataTag(balanceSum, "itemList.Excluded.BalanceSum", " руб. *"));
        sb.AppendLine("<br/><br/>");
        sb.AppendLine("* Сумма балансовой стоимости имущества, исключенного из конкурсной массы, из раздела «Сведения о сформированной конкурсной массе, в том числе о ходе и об итогах описи имущества должника, о ходе и результатах оценки имущества должника» в Отчете конкурсного управляющего");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Блок Имущество гражданина, не включаемое в конкурсную массу
    /// (ФЛ-тип банкротства)
    /// </summary>
    /// <param name="physicalItemList"></param>
    /// <returns></returns>
    private static string CostExcludedAssets(List<PhysicalItemListInfo> physicalItemList)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ИМУЩЕСТВО ГРАЖДАНИНА, НЕ ВКЛЮЧАЕМОЕ В КОНКУРСНУЮ МАССУ </b><br/>");

        // Sums GetFormula, not GetFormulaMassSummand, over IsExcluded items. Non-personal
        // Non_Current and Current items therefore count at AssessedSum here.
        var balanceSum = physicalItemList.Where(x => x.IsExcluded).Sum(x => GetFormula(x));

        sb.AppendLine(GetDoubleDataTag(balanceSum, "PhysicalItemList.Excluded.BalanceSum", " руб. *"));
        sb.AppendLine("<br/><br/>");
        sb.AppendLine("*Сумма стоимости имущества, исключенного из конкурсной массы. <br/>");
        sb.AppendLine("Для имущества должника, внесенного в раздел Имущество гражданина, учитывается стоимость, определенная финансовым управляющим, если данное поле не заполнено, то стоимость приобретения.<br/>");
        sb.AppendLine("Для имущества должника, внесенного в раздел Все одним списком/Все по группам, учитывается рыночная стоимость, если данное поле не заполнено, то остаточная стоимость.</br>");
        sb.AppendLine("Денежные средства в иностранной валюте не учитываются при расчете суммы.");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Same personal-item rules as GetFormulaMassSummand. Non-personal Non_Current and Current
    /// items take AssessedSum, even when it is 0, instead of ResidualSum. For example, a Current
    /// item with AssessedSum 0 and ResidualSum 700 adds 0 here but 700 to the balance total.
    /// </summary>
    private static double GetFormula(PhysicalItemListInfo item)
    {
        if (item.IsPersonal)
        {
            switch (DBCommon.GetPersonalItemGroup(item.ItemTypeId))
            {
                case SystemPersonalItemGroups.Cash:
                case SystemPersonalItemGroups.OtherSecurities:
                case SystemPersonalItemGroups.Receivables:
                    return item.DeterminedByAUSum == 0 ? item.AcquisitionSum : item.DeterminedByAUSum;
                case SystemPersonalItemGroups.MovableProperty:
                    return item.ResidualSum;
                default:
                    return item.DeterminedByAUSum;
            }
        }

        if (item.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.Non_Current) ||
            item.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.Current))
        {
            return item.AssessedSum;
        }

        return item.AssessedSum == 0 ? item.ResidualSum : item.AssessedSum;
    }

    /// <summary>
    /// Блок субсидиарной ответственности
    /// </summary>
    /// <param name="subsidiaries"></param>
    /// <param name="isPhysicalDebtor"></param>
    /// <returns></returns>
    private static string SubsidiaryInfo(List<SubsidiaryInfo>? subsidiaries, bool isPhysicalDebtor = false)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>СУБСИДИАРНАЯ ОТВЕТСТВЕННОСТЬ</b>");
        // The citizen flag forces the "не подавалась" text even when the list has entries. A null
        // or empty list gives the same text.
        if (isPhysicalDebtor || subsidiaries == null || subsidiaries.Count == 0)
        {
            sb.AppendLine("<br/>");
            sb.AppendLine("не подавалась");
        }
        else
        {
            sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td style='width: 20%;text-align: center;'><b>ФИО/Наименование</b></td>");
            sb.AppendLine("<td style='width: 15%;text-align: center;'><b>Подана</b></td>");
            sb.AppendLine("<td style='width: 15%;text-align: center;'><b>Рассмотрена</b></td>");
            sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Результат</b></td>");
            sb.AppendLine("<td style='width: 15%;text-align: center;'><b>Обжалование</b></td>");
            sb.AppendLine("<td style='width: 15%;text-align: center;'><b>Комментарий</b></td>");
            sb.AppendLine("</tr>");

            foreach (var subsidiary in subsidiaries)
            {
                // Position in the full list, used to keep each row's ids apart. Entries equal to
                // an earlier one reuse the earlier index.
                var currentIndex = subsidiaries.IndexOf(subsidiary);

                sb.AppendLine("<tr>");
                sb.AppendLine("<td>");
                sb.AppendLine(GetStringDataTag(subsidiary.Name, $"Subsidiary.{currentIndex}.Name"));
                sb.AppendLine("</td>");

                // DateTime.MinValue means no filing date. The cell is left empty with no span.
                if (subsidiary.Date == DateTime.MinValue)
                {
                    sb.AppendLine("<td></td>");
                }
                else
                {
                    sb.AppendLine("<td>");
                    sb.AppendLine(GetStringDataTag(subsidiary.Date.ToShortDateString(), $"Subsidiary.{currentIndex}.Date"));
                    sb.AppendLine("</td>");
                }

                sb.AppendLine($"<td></td>");
                sb.AppendLine("<td>");
                // Result, a fixed label and ClaimSum formatted as "#,0.00" with " руб." are joined
                // into one copyable span. Under en-US, a ClaimSum of 1500 ends the text with
                // 1,500.00 руб. The <br/> breaks render but are left out of the copied text.
                var resultAttachment =
                    $"{subsidiary.Result} <br/>Размер субсидиарной ответственности <br/>{subsidiary.ClaimSum:#,0.00} руб.";
                sb.AppendLine(GetStringDataTag(resultAttachment, $"Subsidiary.{currentIndex}.Result"));
                sb.AppendLine("</td>");

                sb.AppendLine("</td>");
                sb.AppendLine("<td></td>");
                sb.AppendLine("<td></td>");
                sb.AppendLine("</tr>");

            }

            sb.AppendLine("</table>");
        }

        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Блок Оценка имущества(Юр-лица)
    /// </summary>
    /// <param name="itemList"></param>
    /// <param name="procedure"></param>
    /// <returns></returns>
    private static string PropertyAppraisal(List<ItemListInfo> itemList, ProcedureInfo procedure)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ОЦЕНКА ИМУЩЕСТВА</b>");
        // EstimateDate is a string. An empty or null value means no appraisal, so only the text
        // line is shown.
        if(string.IsNullOrEmpty(procedure.EstimateDate))
        {
            sb.AppendLine("<br/>В ходе процедуры не проводилась");
        }
        else
        {
            sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Наименование имущества</b></td>");
            sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Дата *</b></td>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Сумма, руб. **</b></td>");
            sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Комментарий</b></td>");
            sb.AppendLine("</tr>");

            // Rows are items not flagged IsExcluded, with a non-zero AssessedSum, whose ItemTypeId
            // is not the Non_Current group id or is the Current group id.
            var queryItemList = itemList.Where(x => !x.IsExcluded
                                                    && (x.ItemTypeId != DBCommon.GetGuid(SystemItemGroups.Non_Current)
                                                        || x.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.Current))
                                                    && x.AssessedSum != 0);
            foreach (var item in queryItemList)
            {
                // The index comes from the full itemList, not the filtered sequence. Ids follow
                // each item's place in the model list and can skip numbers.
                var currentIndex = itemList.IndexOf(item);

                sb.AppendLine("<tr>");
                sb.AppendLine("<td>");
                sb.AppendLine(GetStringDataTag(item.Name, $"ItemList.{currentIndex}.Name"));
                sb.AppendLine("</td>");
                sb.AppendLine("<td>");
                sb.AppendLine(GetStringDataTag(procedure.EstimateDate, $"ItemList.{currentIndex}.EstimateDate"));
                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: right;'>");
                // The table shows only items with a non-zero AssessedSum, so this cell always has
                // a value and a button.
                sb.AppendLine(GetDoubleDataTag(item.AssessedSum, $"ItemList.{currentIndex}.AssessedSum"));
                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: left;'>");
                // Newlines in the note become <br> so they render as line breaks. Replace is
                // called on Note directly, so a null note throws here.
                var noteData = item.Note.Replace("\n", "<br>");
                sb.AppendLine(GetStringDataTag(noteData, $"ItemList.{currentIndex}.Note"));
                sb.AppendLine("</td>");
                sb.AppendLine("</tr>");
            }
            // The total row is written with empty cells and no sum.
            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Итого:</td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("</tr>");
            sb.AppendLine("</table>");
            sb.AppendLine("В таблице отражаются объекты конкурсной массы, у которых заполнена рыночная стоимость, и не стоит галочка «Объект исключен из конкурсной массы». <br/>");
            sb.AppendLine("*Информация из поля «Оценка имущества проведена» с вкладки Дополнительно из Свойств процедуры. </br>");
            sb.AppendLine("**Рыночная стоимость, указанная в разделе Конкурсная масса.");
        }
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Блок Оценка имущества (ФЛ-тип банкротства)
    /// </summary>
    /// <param name="physicalItemList"></param>
    /// <param name="procedure"></param>
    /// <returns></returns>
    private static string PropertyAppraisal(List<PhysicalItemListInfo> physicalItemList, ProcedureInfo procedure)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ОЦЕНКА ИМУЩЕСТВА</b>");
        if(string.IsNullOrEmpty(procedure.EstimateDate))
        {
            sb.AppendLine("<br/>В ходе процедуры не проводилась");
        }
        else
        {
            sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Наименование имущества</b></td>");
            sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Дата *</b></td>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Сумма, руб. **</b></td>");
            sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Комментарий</b></td>");
            sb.AppendLine("</tr>");

            // Keeps items that are neither not-included nor excluded. It also drops items whose
            // type id equals the Non_Current, Current or personal MovableProperty group id.
            var queryPhysicalItemList = physicalItemList.Where(x => x.IsNotIncluded == false && x.IsExcluded == false
                && x.ItemTypeId != DBCommon.GetGuid(SystemItemGroups.Non_Current)
                && x.ItemTypeId != DBCommon.GetGuid(SystemItemGroups.Current)
                && x.ItemTypeId != DBCommon.GetGuid(SystemPersonalItemGroups.MovableProperty));
            foreach (var item in queryPhysicalItemList)
            {
                var currentIndex = physicalItemList.IndexOf(item);

                sb.AppendLine("<tr>");
                sb.AppendLine("<td>");
                sb.AppendLine(GetStringDataTag(item.Name, $"PropertyAppraisal.PhysicalItemList.{currentIndex}.Name"));
                sb.AppendLine("</td>");
                sb.AppendLine("<td>");
                sb.AppendLine(GetStringDataTag(procedure.EstimateDate, $"PropertyAppraisal.PhysicalItemList.{currentIndex}.EstimateDate"));
                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: right;'>");
                var itemSum = default(double);
                // Personal items show AssessedSum, or DeterminedByAUSum when AssessedSum is 0.
                // Non-personal items show AssessedSum only. A zero result shows "-" with no span
                // or button.
                if (item.IsPersonal)
                {
                    itemSum = item.AssessedSum != 0 ? item.AssessedSum : item.DeterminedByAUSum;
                }
                else
                {
                    itemSum = item.AssessedSum;
                }

                if (itemSum == 0)
                {
                    sb.AppendLine("-");
                }
                else
                {
                    sb.AppendLine(GetDoubleDataTag(itemSum, $"PropertyAppraisal.PhysicalItemList.{currentIndex}.itemSum"));
                }
                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: left;'>");
                var noteData = item.Note.Replace("\n", "<br>");
                sb.AppendLine(GetStringDataTag(noteData, $"PropertyAppraisal.PhysicalItemList.{currentIndex}.Note"));
                sb.AppendLine("</td>");
                sb.AppendLine("</tr>");
            }

            sb.AppendLine("<tr>");
            sb.AppendLine("<td>Итого:</td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("<td></td>");
            sb.AppendLine("</tr>");

            sb.AppendLine("</table>");
            sb.AppendLine($"В таблице не отображаются объекты, у которых стоит галочка «Объект исключен из конкурсной массы» или «Объект не включен в конкурсную массу». <br/>");
            sb.AppendLine("*Информация из поля «Оценка имущества проведена» с вкладки Дополнительно из Свойств процедуры. <br/>");
            sb.AppendLine("**Для имущества должника, внесенного в раздел Имущество гражданина, подтягивается стоимость, определенная оценщиком, " +
                          "если данное поле не заполнено, то стоимость, " +
                          "определенная финансовым управляющим. Для имущества должника, внесенного в раздел Все одним списком/Все по группам, подтягивается рыночная стоимость.");
        }
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Имущество должника (ФЛ-тип банкротства)
    /// </summary>
    /// <param name="physicalItemList"></param>
    /// <returns></returns>
    private static string Property(List<PhysicalItemListInfo> physicalItemList)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ИМУЩЕСТВО ДОЛЖНИКА</b>");
        sb.AppendLine("<br/><b>Имущество, указанное в описи при подаче заявления о признании должника банкротом</b>");

        // An empty list prints the "absent" text. A list whose items are all IsNotIncluded still
        // gets a table with just the header row.
        if (physicalItemList.Count == 0)
        {
            sb.AppendLine("<br/>Имущество отсутствует/опись не предоставлена");
        }
        else
        {
            sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Наименование</b></td>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Стоимость, руб. *</b></td>");
            sb.AppendLine("<td style='width: 40%;text-align: center;'><b>Комментарий</b></td>");
            sb.AppendLine("</tr>");

            // Items flagged IsNotIncluded are hidden, as the last footnote line states. Excluded
            // items still appear.
            var queryPhysicalItemList = physicalItemList.Where(x => !x.IsNotIncluded);
            foreach (var item in queryPhysicalItemList)
            {
                var currentIndex = physicalItemList.IndexOf(item);

                sb.AppendLine("<tr>");
                sb.AppendLine("<td>");
                sb.AppendLine(GetStringDataTag(item.Name, $"DebtorProperty.PhysicalItemList.{currentIndex}.Name"));
                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: right;'>");
                // Values at filing come from GetFormulaDebtorPhysicalInventory. A zero value shows
                // "-" without a copy button.
                var itemSum = GetFormulaDebtorPhysicalInventory(item);
                if (itemSum == 0)
                {
                    sb.AppendLine("-");
                }
                else
                {
                    sb.AppendLine(GetDoubleDataTag(itemSum, $"DebtorProperty.PhysicalItemList.{currentIndex}.itemSum"));
                }
                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: left;'>");
                var noteData = item.Note.Replace("\n", "<br>");
                sb.AppendLine(GetStringDataTag(noteData, $"DebtorProperty.PhysicalItemList.{currentIndex}.Note"));
                sb.AppendLine("</td>");
                sb.AppendLine("</tr>");
            }

            sb.AppendLine("</table>");
            sb.AppendLine("* Для имущества должника, внесенного в раздел Имущество гражданина, подтягивается стоимость приобретения. <br/>");
            sb.AppendLine("Для имущества должника, внесенного в раздел Все одним списком/Все по группам, подтягивается остаточная стоимость. <br/>");
            sb.AppendLine("Не отображается имущество, у которого установлена галочка «Объект не включен в конкурсную массу».");
        }

        sb.AppendLine("</div><br/>");

        // PropertySevered is appended after this block's closing div and gets the same full list.
        // Every caller of Property gets both tables.
        sb.AppendLine(PropertySevered(physicalItemList));

        return sb.ToString();
    }

    /// <summary>
    /// Filing-time value of a citizen item. Personal cash, other securities and receivables take
    /// AcquisitionSum, and movable property takes ResidualSum. Any other personal group gives 0,
    /// which Property shows as "-". Every non-personal item takes ResidualSum.
    /// </summary>
    private static double GetFormulaDebtorPhysicalInventory(PhysicalItemListInfo item)
    {
        if (item.IsPersonal)
        {
            switch (DBCommon.GetPersonalItemGroup(item.ItemTypeId))
            {
                case SystemPersonalItemGroups.Cash:
                case SystemPersonalItemGroups.OtherSecurities:
                case SystemPersonalItemGroups.Receivables:
                    return item.AcquisitionSum;
                case SystemPersonalItemGroups.MovableProperty:
                    return item.ResidualSum;
                default:
                    return default;
            }
        }

        return item.ResidualSum;
    }

    /// <summary>
    /// Имущество, выявленное финансовым управляющим (ФЛ-тип банкротства)
    /// </summary>
    /// <param name="physicalItemList"></param>
    /// <returns></returns>
    private static string PropertySevered(List<PhysicalItemListInfo> physicalItemList)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>ИМУЩЕСТВО, ВЫЯВЛЕННОЕ ФИНАНСОВЫМ УПРАВЛЯЮЩИМ</b>");

        // The empty test uses the whole list. A list made only of IsNotIncluded items gives a
        // table with no data rows.
        if (physicalItemList.Count == 0)
        {
            sb.AppendLine("<br/>Опись не проводилась/имущество не выявлено ");
        }
        else
        {
            sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

            sb.AppendLine("<tr>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Наименование</b></td>");
            sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Стоимость, руб. *</b></td>");
            sb.AppendLine("<td style='width: 40%;text-align: center;'><b>Комментарий</b></td>");
            sb.AppendLine("</tr>");

            var queryPhysicalItemList = physicalItemList.Where(x => !x.IsNotIncluded);
            foreach (var item in queryPhysicalItemList)
            {
                var currentIndex = physicalItemList.IndexOf(item);

                sb.AppendLine("<tr>");
                sb.AppendLine("<td>");
                sb.AppendLine(
                    GetStringDataTag(item.Name, $"DebtorPropertyByAU.PhysicalItemList.{currentIndex}.Name"));
                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: right;'>");
                // Manager-determined values come from GetFormulaDebtorPhysicalInventoryByAU. Zero
                // shows "-", as in Property.
                var itemSum = GetFormulaDebtorPhysicalInventoryByAU(item);
                if (itemSum == 0)
                {
                    sb.AppendLine("-");
                }
                else
                {
                    sb.AppendLine(GetDoubleDataTag(itemSum,
                        $"DebtorPropertyByAU.PhysicalItemList.{currentIndex}.itemSum"));
                }

                sb.AppendLine("</td>");
                sb.AppendLine("<td style='text-align: left;'>");
                var noteData = item.Note.Replace("\n", "<br>");
                sb.AppendLine(GetStringDataTag(noteData, $"DebtorPropertyByAU.PhysicalItemList.{currentIndex}.Note"));
                sb.AppendLine("</td>");
                sb.AppendLine("</tr>");
            }

            sb.AppendLine("</table>");
            sb.AppendLine("* Для имущества должника, внесенного в раздел Имущество гражданина, подтягивается стоимость, определенная финансовым управляющим, если данное поле не заполнено, то стоимость приобретения. <br/>");
            sb.AppendLine("Для имущества должника, внесенного в раздел Все одним списком/Все по группам, подтягивается рыночная стоимость, если данное поле не заполнено, то остаточная стоимость. <br/>");
            sb.AppendLine("Не отображается имущество, у которого установлена галочка «Объект не включен в конкурсную массу».");
        }

        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Gives the same result as GetFormulaMassSummand in every case: the same personal-group rules,
    /// ResidualSum for Non_Current and Current items, and AssessedSum or ResidualSum for the rest.
    /// This table's values therefore add up in the same way as the citizen balance total.
    /// </summary>
    private static double GetFormulaDebtorPhysicalInventoryByAU(PhysicalItemListInfo item)
    {
        if (item.IsPersonal)
        {
            switch (DBCommon.GetPersonalItemGroup(item.ItemTypeId))
            {
                case SystemPersonalItemGroups.Cash:
                case SystemPersonalItemGroups.OtherSecurities:
                case SystemPersonalItemGroups.Receivables:
                    return item.DeterminedByAUSum == 0 ? item.AcquisitionSum : item.DeterminedByAUSum;
                case SystemPersonalItemGroups.MovableProperty:
                    return item.ResidualSum;
                default:
                    return item.DeterminedByAUSum;
            }
        }

        if (item.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.Non_Current) ||
            item.ItemTypeId == DBCommon.GetGuid(SystemItemGroups.Current))
        {
            return item.ResidualSum;
        }

        return item.AssessedSum == 0 ? item.ResidualSum : item.AssessedSum;
    }

    /// <summary>
    /// Реализация имущества
    /// (Юр-лицо)
    /// </summary>
    /// <param name="itemList"></param>
    /// <returns></returns>
    private static string PropertyByItemList(List<ItemListInfo> itemList)
    {
        // One pass over items that are neither excluded nor not-included, summing SoldSum and
        // MortgageeSum together in a tuple. For example, items (100, 0) and (0, 250) give (100,
        // 250). An empty sequence returns the seed (0, 0).
        var (balanceSumSold, balanceMortgageeSum) = itemList.Where(x => !x.IsExcluded && !x.IsNotIncluded).Aggregate((SoldSum: 0d, MortgageeSum: 0d), (acc, x) => (acc.SoldSum + x.SoldSum, acc.MortgageeSum + x.MortgageeSum));

        return PropertyInfoTableTag(balanceSumSold, balanceMortgageeSum);
    }

    /// <summary>
    /// Реализация имущества (ФЛ-тип банкротства)
    /// </summary>
    /// <param name="physicalItemList"></param>
    /// <returns></returns>
    private static string PropertyByPhysicalItemList(List<PhysicalItemListInfo> physicalItemList)
    {
        // Same aggregation over the citizen list, so both kinds of debtor feed
        // PropertyInfoTableTag the same way.
        var (balanceSumSold, balanceMortgageeSum) = physicalItemList.Where(x => !x.IsExcluded && !x.IsNotIncluded).Aggregate((SoldSum: 0d, MortgageeSum: 0d), (acc, x) => (acc.SoldSum + x.SoldSum, acc.MortgageeSum + x.MortgageeSum));

        return PropertyInfoTableTag(balanceSumSold, balanceMortgageeSum);
    }

    /// <summary>
    /// Таблица реализации имущества
    /// </summary>
    /// <param name="balanceSumSold"></param>
    /// <param name="balanceMortgageeSum"></param>
    /// <returns></returns>
    private static string PropertyInfoTableTag(double balanceSumSold, double balanceMortgageeSum)
    {
        // Only the sold and mortgagee totals are filled in. The initial-price, compensation and
        // claim-assignment rows stay empty.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>РЕАЛИЗАЦИЯ ИМУЩЕСТВА</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'><b>Наименование показателя<b/></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine(
            "<td style='width: 50%'>Сумма начальных цен реализации имущества, указанных в утвержденных предложениях о порядке продажи имущества должника, руб.</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Сумма денежных средств, вырученных от реализации имущества, руб.</td>");
        // The * marker comes after the span and its button, outside GetStringDataTag, so it is
        // neither inside the span nor copied.
        sb.AppendLine($"<td>{GetDoubleDataTag(balanceSumSold, "Property.SoldSum")}*</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'><b>В том числе путем</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Предоставление отступного, руб.</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Уступки кредиторам прав требований о привлечении к субсидиарной ответственности, руб.</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Оставления залоговыми кредиторами предмета залога за собой, руб.</td>");
        sb.AppendLine(
            $"<td>{GetDoubleDataTag(balanceMortgageeSum, "Property.MortgageeSum")}**</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");

        sb.AppendLine(
            "*Сумма значений из поля «Цена продажи» у объектов имущества из разделов «Имущество гражданина», «Всё по группам»/ «Все одним списком», у которых стоит галочка «Объект продан».<br/>");
        sb.AppendLine(
            "**Сумма значений из поля «По цене» у объектов имущества из разделов «Имущество гражданина», «Всё по группам»/ «Все одним списком», у которых стоит галочка «Объект оставлен за залоговым кредитором». <br/>");

        sb.AppendLine("</div> <br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Реестр требований кредиторов
    /// </summary>
    /// <param name="creditorClaims"></param>
    /// <param name="isBuilder"></param>
    /// <returns></returns>
    private static string CreditorClaims(List<CreditorClaimInfo> creditorClaims, bool isBuilder)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>РЕЕСТР ТРЕБОВАНИЙ КРЕДИТОРОВ</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;text-align: center;' colspan='3'><b>Требования</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Сумма требований, включенных в реестр требований кредиторов, руб.</b></td>");
        sb.AppendLine("<td style='width: 30%;text-align: center;'><b>Сумма удовлетворенных требований, руб.</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Сумма удовлетворенных требований в данной процедуре, руб.</b></td>");
        sb.AppendLine("</tr>");

        // Each queue builder gets only its own claims. Claims with a Queue value not picked by
        // these filters appear in no block.
        sb.AppendLine(FirstQueued(creditorClaims.Where(x => x.Queue == 1).ToList()));

        sb.AppendLine(SecondQueued(creditorClaims.Where(x => x.Queue == 2).ToList()));

        // For builder debtors, Queue 10 claims fill the block labelled third queue and Queue 3
        // claims fill an added fourth-queue block. Otherwise Queue 3 fills the third-queue block
        // and Queue 10 claims are not shown.
        if (isBuilder)
        {
            sb.AppendLine(ThirdQueued(creditorClaims.Where(x => x.Queue == 10).ToList()));

            sb.AppendLine(FourthQueued(creditorClaims.Where(x => x.Queue == 3).ToList()));
        }
        else
        {
            sb.AppendLine(ThirdQueued(creditorClaims.Where(x => x.Queue == 3).ToList()));
        }

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='3'><b>Итого:</b></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='6'>В том числе погашено путем</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='5'>Предоставления отступного, руб.</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='5'>Уступки кредиторам прав требований о привлечении к субсидиарной ответственности, руб.</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='5'>Оставления залоговыми кредиторами предмета залога за собой, руб.</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table><br/>");

        // Counts Queue 2 claims with IsPhysicalCreditor, one per claim. A creditor with two such
        // claims is counted twice. A zero count still gets a button because "0" is not empty.
        sb.AppendLine("Количество работников, бывших работников должника, имеющих включенные в реестр требования о выплате выходного пособия и (или) об оплате труда: ");
        sb.AppendLine(GetStringDataTag(
            creditorClaims.Count(x => x.Queue == 2 && x.IsPhysicalCreditor).ToString(),
            "CreditorClaims.PhysicalCreditor.Count"));

        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Реестр требований кредиторов-Первая очередь
    /// </summary>
    /// <param name="claims"></param>
    /// <returns></returns>
    private static string FirstQueued(List<CreditorClaimInfo> claims)
    {
        // Three rows under a label spanning three rows. Only the principal row holds data, taken
        // from every claim passed in. The sanctions row is fixed dashes and the total row is
        // blank.
        var sb = new StringBuilder();

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 10%;' rowspan='3'><b>1-я очередь</b></td>");
        sb.AppendLine("<td style='width: 20%;' colspan='2'>Основной долг</td>");
        var primaryCount = claims.Count;
        var primaryPaidSum = claims.Sum(x => x.PaidSum);

        // The claim total is shown only when the queue has claims. For example, claims of 100 and
        // 50 give 150.00, and no claims give a centered dash.
        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Sum(x => x.ClaimSum), "CreditorClaims.FirstQueue.AllCreditor.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        // Paid figures need a positive PaidSum total. For example, two claims paid 0 show dashes
        // while the claim total is still shown. The same total fills both paid columns under one
        // id, so both buttons copy the first span, which holds the same text.
        if (primaryPaidSum > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FirstQueue.AllCreditor.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FirstQueue.AllCreditor.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Финансовые санкции</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Всего</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        return sb.ToString();
    }

    /// <summary>
    /// Реестр требований кредиторов - Вторая очередь
    /// </summary>
    /// <param name="claims"></param>
    /// <returns></returns>
    private static string SecondQueued(List<CreditorClaimInfo> claims)
    {
        var sb = new StringBuilder();

        // The queue label spans five rows: two principal rows, two sanctions rows and the total
        // row.
        sb.AppendLine("<tr>");
        sb.AppendLine("<td rowspan='5'><b>2-я очередь</b></td>");

        sb.AppendLine("<td style='width: 10%;' rowspan='2'>Основной долг</td>");
        sb.AppendLine("<td style='width: 10%;'>Общая сумма</td>");
        var primaryCount = claims.Count;
        // PaidSum total of all second-queue claims, tested below together with the claim count.
        var primarySumm = claims.Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Sum(x => x.ClaimSum), "CreditorClaims.SecondQueue.AllCreditor.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primarySumm > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primarySumm, "CreditorClaims.SecondQueue.AllCreditor.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primarySumm, "CreditorClaims.SecondQueue.AllCreditor.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>В том числе заработная плата, выходные пособия</td>");
        // The same count and sums are recomputed over claims with IsPhysicalCreditor, giving the
        // wage and severance row.
        primaryCount = claims.Where(x => x.IsPhysicalCreditor).ToList().Count;
        primarySumm = claims.Where(x => x.IsPhysicalCreditor).Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Where(x => x.IsPhysicalCreditor).Sum(x => x.ClaimSum),
                "CreditorClaims.SecondQueue.PhysicalCreditor.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primarySumm > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primarySumm, "CreditorClaims.SecondQueue.PhysicalCreditor.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primarySumm, "CreditorClaims.SecondQueue.PhysicalCreditor.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        // Both sanctions rows are fixed dashes; no claim data feeds them.
        sb.AppendLine("<td style='width: 10%;' rowspan='2'>Финансовые санкции</td>");
        sb.AppendLine("<td style='width: 10%;'>Общая сумма</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>В том числе заработная плата, выходные пособия</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Всего</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        return sb.ToString();
    }

    /// <summary>
    /// Реестр требований кредиторов - Третья очередь
    /// </summary>
    /// <param name="claims"></param>
    /// <returns></returns>
    private static string ThirdQueued(List<CreditorClaimInfo> claims)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<tr>");
        // The label spans seven rows: two section headers, principal, sanctions, secured claims,
        // the secured repayment row and the total.
        sb.AppendLine("<td rowspan='7'><b>3-я очередь</b></td>");
        sb.AppendLine($"<td colspan='5'><b>Требования, не обеспеченные залогом</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Основной долг</td>");
        // Part 2 claims fill the principal row, Part 4 the sanctions row and Part 1 the secured
        // row. Claims with any other Part value are not shown in this block.
        var primaryCount = claims.Where(x => x.Part == 2).ToList().Count;
        var primaryPaidSum = claims.Where(x => x.Part == 2).ToList().Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Where(x => x.Part == 2).Sum(x => x.ClaimSum),
                "CreditorClaims.ThirdQueue.WithoutDebt.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primaryPaidSum > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.ThirdQueue.WithoutDebt.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.ThirdQueue.WithoutDebt.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Финансовые санкции</td>");
        // Same count-and-paid test as the principal row, over Part 4 claims, with ids of their
        // own.
        primaryCount = claims.Where(x => x.Part == 4).ToList().Count;
        primaryPaidSum = claims.Where(x => x.Part == 4).ToList().Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Where(x => x.Part == 4).Sum(x => x.ClaimSum),
                "CreditorClaims.ThirdQueue.OfPenalties.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primaryPaidSum > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.ThirdQueue.OfPenalties.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.ThirdQueue.OfPenalties.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine($"<td colspan='5'><b>Требования, обеспеченные залогом</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Сумма заявленных требований</td>");
        // Part 1 claims give the claimed and paid figures of the secured section. The repayment
        // row below stays blank.
        primaryCount = claims.Where(x => x.Part == 1).ToList().Count;
        primaryPaidSum = claims.Where(x => x.Part == 1).ToList().Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Where(x => x.Part == 1).Sum(x => x.ClaimSum),
                "CreditorClaims.ThirdQueue.WithDebt.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primaryPaidSum > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.ThirdQueue.WithDebt.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.ThirdQueue.WithDebt.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Общая сумма погашения за счет выручки от реализации предмета залога</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Всего</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        return sb.ToString();
    }

    /// <summary>
    /// Реестр требований кредиторов - Четвертая очередь
    /// </summary>
    /// <param name="claims"></param>
    /// <returns></returns>
    private static string FourthQueued(List<CreditorClaimInfo> claims)
    {
        var sb = new StringBuilder();

        sb.AppendLine("<tr>");
        // Same seven-row layout and Part mapping as ThirdQueued, with FourthQueue ids. It is only
        // called for builder debtors, with Queue 3 claims.
        sb.AppendLine("<td rowspan='7'><b>4-я очередь</b></td>");
        sb.AppendLine($"<td colspan='5'><b>Требования, не обеспеченные залогом</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Основной долг</td>");
        var primaryCount = claims.Where(x => x.Part == 2).ToList().Count;
        var primaryPaidSum = claims.Where(x => x.Part == 2).ToList().Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Where(x => x.Part == 2).Sum(x => x.ClaimSum),
                "CreditorClaims.FourthQueue.WithoutDebt.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primaryPaidSum > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FourthQueue.WithoutDebt.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FourthQueue.WithoutDebt.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        sb.AppendLine("</tr>");
        sb.AppendLine("<tr>");

        sb.AppendLine("<td colspan='2'>Финансовые санкции</td>");
        primaryCount = claims.Where(x => x.Part == 4).ToList().Count;
        primaryPaidSum = claims.Where(x => x.Part == 4).ToList().Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Where(x => x.Part == 4).Sum(x => x.ClaimSum),
                "CreditorClaims.FourthQueue.OfPenalties.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primaryPaidSum > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FourthQueue.OfPenalties.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FourthQueue.OfPenalties.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        sb.AppendLine("</tr>");
        sb.AppendLine("<tr>");

        sb.AppendLine($"<td colspan='5'><b>Требования, обеспеченные залогом</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td colspan='2'>Сумма заявленных требований</td>");
        primaryCount = claims.Where(x => x.Part == 1).ToList().Count;
        primaryPaidSum = claims.Where(x => x.Part == 1).ToList().Sum(x => x.PaidSum);

        if (primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(claims.Where(x => x.Part == 1).Sum(x => x.ClaimSum), "CreditorClaims.FourthQueue.WithDebt.ClaimSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }

        if (primaryPaidSum > 0 && primaryCount > 0)
        {
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FourthQueue.WithDebt.PaidSum"));
            sb.AppendLine("</td>");
            sb.AppendLine("<td style='text-align: right;'>");
            sb.AppendLine(GetDecimalDataTag(primaryPaidSum, "CreditorClaims.FourthQueue.WithDebt.PaidSum"));
            sb.AppendLine("</td>");
        }
        else
        {
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
            sb.AppendLine("<td style='text-align: center;'>&mdash;</td>");
        }


        sb.AppendLine("</tr>");
        sb.AppendLine("<tr>");

        sb.AppendLine("<td colspan='2'>Общая сумма погашения за счет выручки от реализации предмета залога</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");
        sb.AppendLine("<tr>");

        sb.AppendLine("<td colspan='2'>Всего</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        return sb.ToString();
    }

    /// <summary>
    /// Расходы на проведение процедуры
    /// (Юр-лицо)
    /// </summary>
    /// <param name="currentClaims"></param>
    /// <param name="isBankruptcyProceeding"></param>
    /// <returns></returns>
    private static string CurrentClaims(List<CurrentClaimInfo> currentClaims, bool isBankruptcyProceeding = false)
    {
        // Three expense rows from current claims: manager reward (Queue 11 with IsRewardAU),
        // engaged persons (Queue 13) and other expenses (Queue 11 without IsRewardAU). Each row
        // shows accrued and paid totals. Claims in other queues are not counted.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>РАСХОДЫ НА ПРОВЕДЕНИЕ ПРОЦЕДУРЫ</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Расход</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Начислено, руб.</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Уплачено, руб.</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Обоснование размера выплаченных сумм</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Основания для превышения размера оплаты услуг</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Вознаграждение АУ</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        // The property pattern needs Queue 11 and IsRewardAU true. A null entry does not match, so
        // it is skipped rather than throwing.
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x is { Queue: 11, IsRewardAU: true }).Sum(x => x.ClaimSum), "CurrentClaims.FirstQueue.ClaimSum", " *"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x is { Queue: 11, IsRewardAU: true }).Sum(x => x.PaidSum), "CurrentClaims.FirstQueue.PaidSum"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Оплата услуг лиц, привлеченных АУ для обеспечения своей деятельности</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        // All Queue 13 claims, whatever their reward flag, go into the engaged-persons row.
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x.Queue == 13).Sum(x => x.ClaimSum), "CurrentClaims.ThirdQueue.ClaimSum", " **"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x.Queue == 13).Sum(x => x.PaidSum), "CurrentClaims.ThirdQueue.PaidSum"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Прочие расходы </td>");
        sb.AppendLine("<td style='text-align: right;'>");
        // Queue 11 claims without the reward flag. Together with the reward row, each Queue 11
        // claim is counted exactly once.
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x is { Queue: 11, IsRewardAU: false }).Sum(x => x.ClaimSum), "CurrentClaims.NotRewardAU.ClaimSum", " ***"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x is { Queue: 11, IsRewardAU: false }).Sum(x => x.PaidSum), "CurrentClaims.NotRewardAU.PaidSum"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Итого:</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");

        // The flag changes only the wording of the first footnote. The sums are the same either
        // way.
        if (isBankruptcyProceeding)
        {
            sb.AppendLine("* учитывается размер вознаграждения АУ за проведение процедуры конкурсного производства из 1-ой очереди текущих требований<br/>");
        }
        else
        {
            sb.AppendLine("* учитывается размер вознаграждения АУ из 1-ой очереди текущих требований<br/>");
        }

        sb.AppendLine("** учитывается размер требований из 3-ой очереди текущих требований<br/>");
        sb.AppendLine("*** учитывается размер требований из 1-ой очереди текущих требований, за исключением вознаграждения АУ<br/>");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Расходы на проведение процедуры
    /// (ФЛ-тип банкротства)
    /// </summary>
    /// <param name="currentClaims"></param>
    /// <param name="isDebtRestructuring"></param>
    /// <returns></returns>
    private static string PhysicalCurrentClaims(List<CurrentClaimInfo> currentClaims, bool isDebtRestructuring)
    {
        // Citizen variant of CurrentClaims. The accrued reward is fixed text, the engaged-persons
        // row is matched by commitment text rather than by queue, and the other-expenses row uses
        // Queue 11 as before.
        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        sb.AppendLine("<b>РАСХОДЫ НА ПРОВЕДЕНИЕ ПРОЦЕДУРЫ</b>");
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Расход</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Начислено, руб.</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Уплачено, руб.</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Обоснование размера выплаченных сумм</b></td>");
        sb.AppendLine("<td style='width: 20%;text-align: center;'><b>Основания для превышения размера оплаты услуг</b></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Вознаграждение АУ</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        // The accrued reward is the literal "25 000", not a sum from the claims. Its button copies
        // that text, space included.
        sb.AppendLine(GetStringDataTag("25 000", "CurrentClaims.FirstQueue.ClaimSum", " *"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x.Queue == 11 && x.IsRewardAU).Sum(x => x.PaidSum), "CurrentClaims.FirstQueue.PaidSum"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Оплата услуг лиц, привлеченных АУ для обеспечения своей деятельности</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        // Claims are picked by exact equality with PayForActivitiesPersonsCommitment, from any
        // queue.
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x.Commitment == PayForActivitiesPersonsCommitment).Sum(x => x.ClaimSum), "CurrentClaims.PayForActivitiesPersons.ClaimSum"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x.Commitment == PayForActivitiesPersonsCommitment).Sum(x => x.PaidSum), "CurrentClaims.PayForActivitiesPersons.PaidSum"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Прочие расходы </td>");
        sb.AppendLine("<td style='text-align: right;'>");
        // Queue 11 claims without the reward flag. A Queue 11 claim with the commitment text
        // counts both here and in the row above, as the footnote warns.
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x.Queue == 11 && !x.IsRewardAU).Sum(x => x.ClaimSum), "CurrentClaims.NotRewardAU.ClaimSum", " **"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td style='text-align: right;'>");
        sb.AppendLine(GetDecimalDataTag(currentClaims.Where(x => x.Queue == 11 && !x.IsRewardAU).Sum(x => x.PaidSum), "CurrentClaims.NotRewardAU.PaidSum"));
        sb.AppendLine("</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td>Итого:</td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("<td></td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("* учитывается размер вознаграждения финансового управляющего за процедуру 25 000 рублей<br/>");

        // Only the footnote wording depends on the flag. Debt restructuring passes true.
        var procedureName = isDebtRestructuring
            ? "реструктуризации долгов"
            : "реализацию имущества";

        sb.AppendLine("** учитывается размер требований из 1-ой очереди текущих требований за процедуру " + procedureName + ", за исключением вознаграждения ФУ. Обратите внимание, что в данной сумме могут учитываться требования по оплате услуг лиц, привлеченных АУ для обеспечения своей деятельности, а также требования по уплате алиментов.<br/>");
        sb.AppendLine("</div><br/>");

        return sb.ToString();
    }

    /// <summary>
    /// Блок Судебный акт о завершении процедуры
    /// Тег Дата
    /// </summary>
    /// <param name="procedure"></param>
    /// <param name="procedureFinish"></param>
    /// <returns></returns>
    private static string CourtActForBankruptcy(ProcedureInfo procedure, ManagerProcedureFinishModel? procedureFinish)
    {
        // With no finish model, or an Active one, the block is empty. The caller's AppendLine then
        // adds only a line break.
        if (procedureFinish == null || procedureFinish.ProcedureFinishStatus == ProcedureFinishStatus.Active)
        {
            return string.Empty;
        }

        var sb = new StringBuilder();

        sb.AppendLine("<div>");
        // Property realization and deceased debtor get the realization heading. Every other type
        // reaching here gets the debt restructuring heading.
        if (procedure.ProcedureType == ManagerProcedureType.PropertyRealization || procedure.ProcedureType == ManagerProcedureType.DeceasedDebtor)
        {
            sb.AppendLine("<b>СУДЕБНЫЙ АКТ ПО РЕЗУЛЬТАТАМ ПРОЦЕДУРЫ РЕАЛИЗАЦИИ ИМУЩЕСТВА ГРАЖДАНИНА</b>");
        }
        else
        {
            sb.AppendLine("<b>СУДЕБНЫЙ АКТ ПО РЕЗУЛЬТАТАМ ПРОЦЕДУРЫ РЕСТРУКТУРИЗАЦИИ ДОЛГОВ ГРАЖДАНИНА</b>");
        }
        sb.AppendLine("<table cellspacing='1' border='1' cellpadding='5' width='100%'>");

        sb.AppendLine("<tr>");
        sb.AppendLine("<td style='width: 30%;'>Дата</td>");
        sb.AppendLine("<td>");

        // Only CourtDate is shown, in the fixed dd.MM.yyyy pattern. Unset, the cell stays empty
        // even when ResolutionDate is set.
        if (procedureFinish.CourtDate != default)
        {
            sb.AppendLine(GetStringDataTag(procedureFinish.CourtDate.ToString("dd.MM.yyyy"), "Procedure.CourtDate"));
        }
        sb.AppendLine("</td>");
        sb.AppendLine("</tr>");

        sb.AppendLine("</table>");
        sb.AppendLine("</div>");

        return sb.ToString();
    }

    #endregion
}
