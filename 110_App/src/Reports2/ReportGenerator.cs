/*
 * Builds the debtor's financial obligations report from the packages that
 * ReportBuilder.BuildSummary returns for the selected menu row, turning each package and its
 * tracks into ReportRow objects inside an AttachmentBatch. BuildReport stores the package list and
 * resets the row counter in static fields, then FormReportTable reads that list. MakeRowNumber
 * relies on packages and their tracks being visited in order. Because the state is static, every
 * call shares one list and one counter.
 */
using System;
using System.Collections.Generic;
using AmaCore;
using App.Forms2;
using App.Reporting;
using App.Resources;
using CreditorRegistry;
using Reporting;

namespace Reports2
{
    /// <summary>
    /// Сведения и условиях финансовых обязательств должника
    /// </summary>
    public class ReportGenerator
    {
        /// <summary>
        /// Сформировать данные для отчета
        /// </summary>
        /// <param name="p_Customer">Пунк меню выбранный для отчета</param>
        /// <param name="p_HasThousands">Формат данных в тысячах(т.е. с тремя 0 в конце)</param>
        /// <param name="p_dtServer">Дата времени сервера</param>
        /// <returns></returns>
        public static AttachmentBatch BuildReport(ManagerProcedureDataSet.ManagerProcedureRow p_Customer, bool p_HasThousands, DateTime p_dtServer)
        {
            // Form has to run before FormReportTable, because FormReportTable reads the static
            // _Finobligators list and not a parameter.
            _Finobligators = Form(p_Customer, p_dtServer);
            _rowNumber = 0;

            AttachmentBatch prepareReport = new AttachmentBatch();
            prepareReport.ReportData(FormReportTable(p_Customer, p_HasThousands));

            return prepareReport;
        }

        /// <summary>
        /// Сформировать строки для отчета
        /// </summary>
        /// <param name="p_Customer"></param>
        /// <param name="p_HasThousands"></param>
        /// <returns></returns>
        private static ReportRow[] FormReportTable(ManagerProcedureDataSet.ManagerProcedureRow p_Customer, bool p_HasThousands)
        {

            List<ReportRow> listOfRow = new List<ReportRow>();
            // Each package yields one non-main total row, followed by one main row for every track
            // it keeps.
            foreach (Package finObligatorData in _Finobligators)
            {
                ReportRow finOligRow = new ReportRow();
                finOligRow.CreditorName(finObligatorData.Name);
                finOligRow.Guarantees(DevideByHasThousands(finObligatorData.Total, p_HasThousands));
                finOligRow.Collateral(DevideByHasThousands(finObligatorData.Completed, p_HasThousands));
                // A percent of exactly zero is shown as the LocalText511 text instead of a
                // formatted number.
                finOligRow.Percent(finObligatorData.Percent == 0d ? StringTable.LocalText511() : finObligatorData.Percent.ToString(StringTable.PercentNumberFormat()));
                finOligRow.DocumentDate(string.Empty);
                finOligRow.MainRow(false);
                // A Package argument resets the counter, so the package row is numbered "0" and
                // its tracks after it 1, 2, 3 and so on.
                finOligRow.RowNumber(MakeRowNumber(finObligatorData));
                listOfRow.Add(finOligRow);

                foreach (Track provisionData in finObligatorData.Tracks)
                {
                    // A track with Mode 1 and nothing completed is skipped before MakeRowNumber is
                    // called, so it uses no number. For example, tracks A, B (skipped) and C are
                    // numbered 1 and 2.
                    if (provisionData.Mode == 1
                        && provisionData.Completed == 0d)
                    {
                        continue;
                    }

                    ReportRow finOligRowExt = new ReportRow();
                    finOligRowExt.CreditorName(provisionData.Title);
                    finOligRowExt.Guarantees(DevideByHasThousands(provisionData.Total, p_HasThousands));
                    finOligRowExt.Collateral(DevideByHasThousands(provisionData.Completed, p_HasThousands));
                    finOligRowExt.Percent(provisionData.Percent == 0d ? StringTable.LocalText511() : provisionData.Percent.ToString(StringTable.PercentNumberFormat()));
                    // The track's timestamps become the document-date text. A track with a null
                    // timestamp list gets an empty date.
                    finOligRowExt.DocumentDate(MakeDoc(provisionData.Timestamps));
                    finOligRowExt.MainRow(true);
                    finOligRowExt.RowNumber(MakeRowNumber(provisionData));
                    listOfRow.Add(finOligRowExt);
                }
            }


            return listOfRow.ToArray();
        }

        /// <summary>
        /// Сформировать данные для отчета
        /// </summary>
        /// <param name="p_Customer"></param>
        /// <param name="p_dtServer">Дата времени сервера</param>
        /// <returns></returns>
        private static List<Package> Form(ManagerProcedureDataSet.ManagerProcedureRow p_Customer, DateTime p_dtServer)
        {
            // The Assignment is built from three identifiers of the selected row, and its outline
            // and permission flags are copied from the application configuration before the
            // summary is built.
            Assignment assignment = new Assignment(p_Customer.IdentifierValue1, p_Customer.IdentifierValue2, p_Customer.IdentifierValue3)
            {
                ShowOutline = AppConfig.Instance().ShowOutline
            };
            assignment.ApplyPermissions(AppConfig.Instance().AllowSharedAccess, AppConfig.Instance().AllowLocking, AppConfig.Instance().AllowVersioning, AppConfig.Instance().AllowRollback);
            return ReportBuilder.BuildSummary(assignment, p_dtServer, false, p_Customer.IdentifierValue3, true);
        }

        /// <summary>
        /// Делит сумму путем преобразования в строку
        /// </summary>
        /// <param name="p_Sum"></param>
        /// <param name="p_HasThousands"></param>
        /// <returns></returns>
        private static string DevideByHasThousands(double p_Sum, bool p_HasThousands)
        {
            string strBalance = string.Empty;

            if (p_HasThousands)
            {
                // In thousands mode the sum is divided before formatting, so 1500000 is passed to
                // the format as 1500. Otherwise the raw sum is formatted with a different format
                // string.
                strBalance = string.Format(StringTable.CachedString974(), p_Sum / 1000d);
            }
            else
            {
                strBalance = string.Format(StringTable.CachedString973(), p_Sum);
            }

            return strBalance;
        }
        /// <summary>
        /// Счетчик для строк
        /// </summary>
        /// <param name="p_Finobligator"></param>
        /// <returns></returns>
        private static string MakeRowNumber(Object p_Finobligator)
        {
            // The exact runtime type is compared, so only a Package resets the counter. Any other
            // object, such as a Track, advances it.
            if (p_Finobligator.GetType() == typeof(Package))
            {
                _rowNumber = 0;
            }
            else
            {
                _rowNumber++;
            }

            return _rowNumber.ToString();
        }
        /// <summary>
        /// Конкатенация дат
        /// </summary>
        /// <param name="p_Dates"></param>
        /// <returns></returns>
        private static string MakeDoc(List<DateTime> p_Dates)
        {
            string strDocs = string.Empty;
            // A null list gives an empty string. Every date is followed by the separator,
            // including the last, so two dates give "d1<sep>d2<sep>".
            if (p_Dates != null)
            {
                for (int i = 0; i < p_Dates.Count; i++)
                {
                    strDocs += p_Dates[i].ToShortDateString() + StringTable.DateSeparator();
                }
            }
            return strDocs;
        }


        /// <summary>
        /// Holds the packages built by the latest BuildReport call, which FormReportTable reads
        /// next.
        /// </summary>
        private static List<Package> _Finobligators;
        /// <summary>
        /// The number of the last track row within the current package. It is reset to 0 by each
        /// package row.
        /// </summary>
        private static int _rowNumber;
    }
}
