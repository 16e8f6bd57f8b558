using log4net;
using OBVEVO.Common.CS.Sys;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using static OBVEVO.Data.InternalDS;

namespace GARTARO.Data.CS.Documents.AdvanceReport
{
    /// <summary>
    /// Writes the advance report of the chosen expenses behind the progress window: the figures of
    /// AdvanceReportData and one line per expense, as a document Word opens (HTML saved as .doc in
    /// the temporary folder), which is then opened.
    /// </summary>
    public class AdvanceReportGeneration : ThreadProc
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(AdvanceReportGeneration));

        private readonly Guid _manProcId;
        private readonly List<AccountingSummaryRow> _rowList;
        private readonly DateTime _advanceDate;

        /// <summary>The document written, once the generation has ended.</summary>
        public string DocumentPath { get; private set; }

        public AdvanceReportGeneration(Guid manProcId, List<AccountingSummaryRow> rowList, DateTime advanceDate)
        {
            _manProcId = manProcId;
            _rowList = rowList;
            _advanceDate = advanceDate;
        }

        public void StartGeneragingProcess()
        {
            ProcArgs.Count = 2;
            ProcArgs.CanCanceled = false;
            ProcArgs.State = State.StartProcess;
            CurrentThread = new Thread(Generate) { IsBackground = true };
            CurrentThread.Start();
        }

        private void Generate()
        {
            try
            {
                ProcArgs.Message = "Сбор данных";
                var model = AdvanceReportData.GetReportData(_manProcId, _rowList, _advanceDate);
                ProcArgs.Position = 1;
                ProcArgs.Message = "Генерация документа";
                DocumentPath = Path.Combine(Path.GetTempPath(), $"Авансовый отчет {model.AdvanceReportDate:dd.MM.yyyy}.doc");
                File.WriteAllText(DocumentPath, BuildDocument(model, _rowList), Encoding.UTF8);
                ProcArgs.Position = 2;
                Process.Start(DocumentPath);
                ProcArgs.State = State.EndProcess;
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
                _ThreadException = ex;
                ProcArgs.State = State.ErrorProcess;
            }
        }

        internal static string BuildDocument(AdvanceReportModel model, IEnumerable<AccountingSummaryRow> rows)
        {
            var html = new StringBuilder();
            html.Append("<html><head><meta charset=\"utf-8\"></head><body>");
            html.Append($"<h3>Авансовый отчет от {model.AdvanceReportDate:dd.MM.yyyy}</h3>");
            html.Append($"<p>{Encode(model.DebtorName)}</p>");
            if (!model.IsPhysical && !string.IsNullOrEmpty(model.OKPO))
                html.Append($"<p>ОКПО {Encode(model.OKPO)}</p>");
            html.Append("<table border=\"1\" cellspacing=\"0\" cellpadding=\"2\">");
            foreach (var row in rows)
            {
                var date = row.Table.Columns.Contains("transaction_date") && !row.IsNull("transaction_date")
                    ? ((DateTime)row["transaction_date"]).ToString("dd.MM.yyyy") : string.Empty;
                var category = row.IscategoryNull() ? string.Empty : row.category;
                var amount = row.IsamountNull() ? 0m : Math.Abs(row.amount);
                html.Append($"<tr><td>{date}</td><td>{Encode(row.IspayerNull() ? string.Empty : row.payer)}</td><td>{Encode(category)}</td><td align=\"right\">{amount:N2}</td></tr>");
            }
            html.Append($"<tr><td colspan=\"3\">Итого</td><td align=\"right\">{model.Sum:N2}</td></tr></table>");
            html.Append($"<p>{Encode(model.ShortManagerName)}</p></body></html>");
            return html.ToString();
        }

        private static string Encode(string text)
        {
            return WebUtility.HtmlEncode(text ?? string.Empty);
        }
    }
}
