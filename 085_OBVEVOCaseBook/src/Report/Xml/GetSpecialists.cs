/*
 * Turns a procedure's team records into preview rows for specialists engaged for a fee, one row
 * per record in the order they are returned. Fee, contract and payment source come from
 * ManagerProcedureTeamBO helpers. Additional agreements stored as JSON on a record are expanded
 * into their own entries. Each entry's name is the agreement number and date plus a bracketed note
 * from GetNoteForAdditionalContact, which compares the agreement with its base record to flag a
 * changed fee or an extended term.
 */
using Newtonsoft.Json;
using OBVEVO.CaseBook.Xml;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;

namespace OBVEVO.CaseBook.Report.Xml
{
    public class GetSpecialists
    {

        #region Специалисты, привлекаемые на возмездной основе 3.1

        public SpecialistForPreview[] GetSpecialistInfoForPreview(Guid manprocId)
        {
            var list = new List<SpecialistForPreview>();

            var result = ManagerProcedureTeamBO.GetAll(manprocId);
            foreach (ManagerProcedureTeamDS.ManagerProcedureTeamRow row in result.ManagerProcedureTeam)
            {
                var item = new SpecialistForPreview()
                {
                    Тип = !row.IsdescriptionNull() ? row.description : null,
                    Аккредитация = !row.IsaccreditationNull() ? row.accreditation : null,
                    Наименование = StringUtils.FullName(row.firstname, row.middlename, row.lastname).Trim(),
                    Договор = ManagerProcedureTeamBO.SafeGetContractWithAdditionalContractLine(row),
                    Оплата = ManagerProcedureTeamBO.SafeGetContractAmount(row).Trim(),
                    Вид_расходов = ManagerProcedureTeamBO.SafeGetPaymentSource(row),
                    ИНН = "",
                    Доп_соглашения = new ДопСоглашение[] {}
                };

                if (!row.Isadditional_contractNull())
                {
                    List<AdditionalContractInfo> additionalContractlist = new List<AdditionalContractInfo>();
                    // The JSON can come back as null, for example for a literal null, which the
                    // next check handles; an empty array leaves the default empty array in place.
                    additionalContractlist = JsonConvert.DeserializeObject<List<AdditionalContractInfo>>(row.additional_contract);
                    if (additionalContractlist != null)
                    {
                        List<ДопСоглашение> additionalContractlist2 = new List<ДопСоглашение>();
                        foreach (AdditionalContractInfo additionalContractitem in additionalContractlist)
                        {
                            ДопСоглашение itemadd = new ДопСоглашение()
                            {
                                Наименование = "№ " + additionalContractitem.NumberContract + " от " + additionalContractitem.DateContract
                                                    + GetNoteForAdditionalContact(additionalContractitem, row),
                                Оплата = ManagerProcedureTeamBO.SafeGetAdditionalContractAmount(additionalContractitem.Amount, additionalContractitem.PaymentType, additionalContractitem.Regularity).Trim()
                            };
                            additionalContractlist2.Add(itemadd);
                        }

                        if (additionalContractlist2.Count > 0)
                        {
                            item.Доп_соглашения = additionalContractlist2.ToArray();
                        }
                    }
                }
                list.Add(item);
            }

            return list.ToArray();
        }

        /// <summary>
        /// Builds the bracketed note from up to two parts, a fee change and a term extension, and
        /// returns an empty string when neither applies.
        /// </summary>
        private static string GetNoteForAdditionalContact(AdditionalContractInfo additionalContract,
            ManagerProcedureTeamDS.ManagerProcedureTeamRow teamRow)
        {
            string Note = string.Empty;
            string NoteAmount = string.Empty;
            decimal amount = 0;
            if (!teamRow.IsamountNull())
                amount = teamRow.amount;
            decimal additionalContractAmount = 0;
            if (!string.IsNullOrEmpty(additionalContract.Amount))
                decimal.TryParse(additionalContract.Amount, out additionalContractAmount);
            // A change is flagged only when both amounts are non-zero and differ. For example, a
            // base amount of 10000 and an agreement amount of "12000" produce the note. A null
            // base amount, or an agreement amount that does not parse, stays 0 and produces no
            // note.
            if (amount != 0 && additionalContractAmount != 0 && amount != additionalContractAmount)
            {
                NoteAmount = "с " + additionalContract.DateStart + " изменен размер вознаграждения";
            }

            string NoteDateFinish = string.Empty;
            DateTime dateFinish = DateTime.MinValue;
            if (!string.IsNullOrEmpty(additionalContract.DateFinish))
            {
                DateTime.TryParse(additionalContract.DateFinish, out dateFinish);
            }

            // Any parsable finish date adds the extension note, whatever its value; the note shows
            // the stored text, not the parsed date.
            if (dateFinish != DateTime.MinValue)
            {
                NoteDateFinish = "срок действия договора продлен до " + additionalContract.DateFinish;
            }

            if (!string.IsNullOrEmpty(NoteAmount) || !string.IsNullOrEmpty(NoteDateFinish))
            {
                Note = " (";
                if (!string.IsNullOrEmpty(NoteAmount))
                    Note += NoteAmount;

                // With both parts the result reads " (с X изменен размер вознаграждения, срок
                // действия договора продлен до Y)". With only one part, the else branch appends
                // the other part's empty string, so the brackets hold just that one.
                if (!string.IsNullOrEmpty(NoteAmount) && !string.IsNullOrEmpty(NoteDateFinish))
                {
                    Note += ", " + NoteDateFinish;
                }
                else
                {
                    Note += NoteDateFinish;
                }
                Note += ")";
            }
            return Note;
        }
        #endregion
    }
}
