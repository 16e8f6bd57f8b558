/*
 * Prepares the list of a procedure's engaged specialists for the report preview.
 * GetSpecialistInfoForPreview maps each specialist row to a SpecialistForPreview, using
 * ProceduresHelper for the name, contract and payment text. It also expands the row's
 * ADDITIONAL_CONTRACT_INFO JSON into additional agreements. Each agreement title ends with a
 * change note built by GetAdditionalContractChanges from the agreement and the main contract row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.CaseBook.Report.Xml;
using log4net;
using OBVEVO.Data;
using Newtonsoft.Json;
using Excel = Microsoft.Office.Interop.Excel;
using OBVEVO.Data.DebtorDebt.DebtorDebt;
using OBVEVO.Domain.DebtorDebt;
using System.Web.Script.Serialization;
using OBVEVO.Data.Procedures;
using OBVEVO.Domain.Procedures;
using OBVEVO.Data.ProcessingPeriod;
using OBVEVO.Data.Specialists;
using OBVEVO.Data.PersonalProperty;
using OBVEVO.Domain.PersonalProperty;

namespace OBVEVO.CaseBook.Report.Xml
{
    public class GetSpecialists
    {
        /// <summary>
        /// Получение всех привлеченных специалистов, относящихся к определенной процедуре.
        /// </summary>
        public SpecialistForPreview[] GetSpecialistInfoForPreview(Guid manprocId)
        {
            List<SpecialistForPreview> result = new List<SpecialistForPreview>();

            ManagerProceduresSpecialistsDT proSpecs = ManagerProceduresSpecialistsTableAdapter.GetSpecialistsByProcID(manprocId);
            // Produces one preview entry per specialist row, in adapter order.
            foreach (ManagerProceduresSpecialistsRow proSpec in proSpecs)
            {
                // ИНН is always an empty string. Доп_соглашения starts as an empty array, so it is
                // never null in the output.
                SpecialistForPreview specForPreview = new SpecialistForPreview
                {
                    Тип = !proSpec.IsSPECIALIST_TYPE_NAMENull() ? proSpec.SPECIALIST_TYPE_NAME : null,
                    Аккредитация = !proSpec.IsACCRED_NUMBERNull() ? proSpec.ACCRED_NUMBER : null,
                    Наименование = ProceduresHelper.GetSpecFIO(proSpec.NAME, proSpec.MIDDLE_NAME, proSpec.LAST_NAME).Trim(),
                    Договор = ProceduresHelper.GetSpecContractInfo(proSpec),
                    Оплата = ProceduresHelper.GetPaymentInfo(proSpec).Trim(),
                    Вид_расходов = ProceduresHelper.GetPaymentTypeInfo(proSpec),
                    ИНН = "",
                    Доп_соглашения = new ДопСоглашение[0]
                };

                //логика списка доп соглашений
                if (!proSpec.IsADDITIONAL_CONTRACT_INFONull())
                {
                    List<AdditionalContractInfo> contractInfoList = new List<AdditionalContractInfo>();

                    // The deserializer may yield null, for example for a literal null in the
                    // column. The next check then skips it and the empty array stays.
                    contractInfoList = JsonConvert.DeserializeObject<List<AdditionalContractInfo>>(proSpec.ADDITIONAL_CONTRACT_INFO);
                    if (contractInfoList != null)
                    {
                        List<ДопСоглашение> addContractList = new List<ДопСоглашение>();

                        foreach (AdditionalContractInfo addContractRow in contractInfoList)
                        {
                            // The title joins the number, the date text as stored and the change
                            // note. For example, number 5 with a reported fee change gives "№ 5 от
                            // <DateContract> (с <DateStart> изменен размер вознаграждения)".
                            addContractList.Add(new ДопСоглашение
                            {
                                Наименование = String.Format("№ {0} от {1}{2}",
                                    addContractRow.NumberContract,
                                    addContractRow.DateContract,
                                    GetAdditionalContractChanges(addContractRow, proSpec)
                                ),
                                Оплата = ProceduresHelper.GetPaymentInfo(addContractRow.Amount, addContractRow.PaymentType, addContractRow.Regularity).Trim()
                            });
                        }
                        // Replaces the empty default only when at least one agreement was read.
                        if (addContractList.Count > 0)
                            specForPreview.Доп_соглашения = addContractList.ToArray();
                    }
                }
                result.Add(specForPreview);
            }

            return result.ToArray();
        }

        /// <summary>
        /// Получение информации об изменениях доп. соглашений дополнительного соглашения привлеченного специалиста.
        /// </summary>
        /// <param name="additionalContractInfo"></param>
        /// <param name="mptRow"></param>
        /// <returns>Информация об изменении дополнительного соглашения</returns>
        private static string GetAdditionalContractChanges(AdditionalContractInfo additionalContractInfo, ManagerProceduresSpecialistsRow mptRow)
        {
            // A fee change is reported only when both the main and the agreement amounts are
            // non-zero and differ. An extension is reported only when DateFinish parses as a date.
            // The stored strings, not the parsed values, appear in the text.
            string changesInContract = string.Empty;  // информация об изменениях
            string amountChanges = string.Empty;
            decimal mainContractAmount = 0;
            if (!mptRow.IsAMOUNTNull())
                mainContractAmount = mptRow.AMOUNT;
            decimal additionalContractAmount = 0;
            // An empty or unparseable amount leaves 0, because TryParse sets its out value to 0 on
            // failure, so no fee change is reported.
            if (!string.IsNullOrEmpty(additionalContractInfo.Amount))
                decimal.TryParse(additionalContractInfo.Amount, out additionalContractAmount);

            // В Доп. соглашении изменился размер вознаграждения (проверяем различие в цифрах)
            if (mainContractAmount != 0 && additionalContractAmount != 0 && mainContractAmount != additionalContractAmount)
                amountChanges = "с " + additionalContractInfo.DateStart + " изменен размер вознаграждения";

            string dateChanges = string.Empty;
            DateTime tempEndDate = DateTime.MinValue;
            // tempEndDate stays DateTime.MinValue when DateFinish is empty or does not parse,
            // which suppresses the extension note.
            if (!string.IsNullOrEmpty(additionalContractInfo.DateFinish))
                DateTime.TryParse(additionalContractInfo.DateFinish, out tempEndDate);
            if (tempEndDate != DateTime.MinValue)
                dateChanges = "срок действия договора продлен до " + additionalContractInfo.DateFinish;

            // The result is empty, " (A)", " (B)" or " (A, B)". The leading space lets the caller
            // append it directly after the date. For example, main amount 10000, agreement "12000"
            // and a valid finish date give both parts joined by a comma.
            if (!string.IsNullOrEmpty(amountChanges) || !string.IsNullOrEmpty(dateChanges))
            {
                changesInContract = " (";
                if (!string.IsNullOrEmpty(amountChanges))
                    changesInContract += amountChanges;
                if (!string.IsNullOrEmpty(amountChanges) && !string.IsNullOrEmpty(dateChanges))
                    changesInContract += ", " + dateChanges;
                else
                    changesInContract += dateChanges;
                changesInContract += ")";
            }
            return changesInContract;
        }
    }
}
