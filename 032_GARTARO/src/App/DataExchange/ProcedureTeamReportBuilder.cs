/*
 * Turns the procedure team rows into the specialist entries of a procedure report, one Специалист
 * per row with contract, payment, expense type and service description, and null columns become
 * empty strings. GetSpecialists walks the rows. For a row with a stored additional_contract it
 * calls ParseAdditionalContract, which reads that column as a JSON list and makes one
 * ДопСоглашение per element. TextIfChange supplies each agreement name's parenthesised note by
 * comparing the element's amount with the row's base amount and checking for a parseable finish
 * date.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Helpers;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureTeamDS;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;

namespace App.DataExchange
{
    internal class ProcedureTeamReportBuilder
    {
        /// <summary>
        /// Returns one entry per team row, in the order GetAll yields them. When dateFrom is given,
        /// a row whose contract date is later than it is left out. Rows without a contract date are
        /// kept, and so is every row when dateFrom is null. For example, with dateFrom at noon of a
        /// day, a row dated the next day is skipped and one dated earlier stays.
        /// </summary>
        public static Специалист[] GetSpecialists(Guid procId, DateTime? dateFrom = null)
        {
            var result = new List<Специалист>();
            foreach (ManagerProcedureTeamRow row in ManagerProcedureTeamBO.GetAll(procId, null).ManagerProcedureTeam)
            {
                if (!row.Isdoc_dateNull() && dateFrom != null)
                {
                    DateTime check = row.doc_date;
                    if (check > dateFrom.Value) { continue; }
                }

                var name = string.Empty;
                // A person's name joins last, first and middle name with single spaces. The result
                // is trimmed when the entry is built, so a missing middle name leaves no trailing
                // space.
                if (!row.is_organization)
                {
                    string firstname = !row.IsfirstnameNull() ? row.firstname : string.Empty;
                    string middlename = !row.IsmiddlenameNull() ? row.middlename : string.Empty;
                    name = row.lastname + " " + firstname + " " + middlename;
                }
                else
                {
                    // An organization's name is taken from the lastname column alone.
                    name = (!row.IslastnameNull() ? row.lastname : string.Empty);
                }

                // ИНН is filled only for organizations, so for a person it is empty whatever the
                // column holds. Dates go through XMLModelDateHelper.GetDateString and absent ones
                // become empty strings. A null additional_contract gives an empty agreement array
                // without touching the JSON parser.
                result.Add(new Специалист
                {
                    Тип = row.is_organization ? "Организация" : "Специалист",
                    Аккредитация = !row.IsaccreditationNull() ? row.accreditation : string.Empty,
                    Наименование = name.Trim(),
                    ИНН = row.is_organization ? !row.IsinnNull() ? row.inn : string.Empty : string.Empty,
                    Договор = new ДоговорСпециалиста()
                    {
                        Наименование = !row.Isdoc_kindNull() ? row.doc_kind : string.Empty,
                        Номер = !row.Isdoc_numberNull() ? row.doc_number : string.Empty,
                        Дата = !row.Isdoc_dateNull() ? XMLModelDateHelper.GetDateString(row.doc_date) : string.Empty,
                        Срок = new СрокиПоДоговру()
                        {
                            Начало = !row.Isstarting_dateNull() ? XMLModelDateHelper.GetDateString(row.starting_date) : string.Empty,
                            Конец = new ЗавершениеДоговора()
                            {
                                Дата = !row.Isexpiration_dateNull() ? XMLModelDateHelper.GetDateString(row.expiration_date) : string.Empty,
                                Событие = !row.Isexpiration_descNull() ? row.expiration_desc : string.Empty
                            }
                        },
                        Сведения_о_договоре = ManagerProcedureTeamBO.SafeGetContractWithAdditionalContractLine(row),
                        Доп_соглашения = row.Isadditional_contractNull() ? new ДопСоглашение[0] : ParseAdditionalContract(row),
                        Расторжение_договора = ManagerProcedureTeamBO.GetInfoOnTerminationOfContract(row)
                    },
                    Оплата = new ПлатежнаяИнформация()
                    {
                        Размер = !row.IsamountNull() ? Convert.ToString(row.amount) : string.Empty,
                        Вид_начисления = !row.IsregularityNull() ? Convert.ToString(row.regularity) : string.Empty,
                        Источник = !row.Isfounding_sourceNull() ? row.founding_source : string.Empty,
                        Сведения_об_оплате = ManagerProcedureTeamBO.SafeGetContractAmount(row).Trim()
                    },
                    Вид_расходов = ManagerProcedureTeamBO.SafeGetPaymentSource(row),
                    Характер_услуг = !row.IsdescriptionNull() ? row.description : string.Empty,
                });
            }

            return result.ToArray();
        }

        /// <summary>
        /// Returns an empty array when the column is null or the JSON deserializes to null. A
        /// malformed JSON string makes JsonConvert throw, and nothing here catches it, so it leaves
        /// GetSpecialists as well.
        /// </summary>
        private static ДопСоглашение[] ParseAdditionalContract(ManagerProcedureTeamRow row)
        {
            var result = new List<ДопСоглашение>();
            if (!row.Isadditional_contractNull())
            {
                var list = new List<AdditionalContractInfo>();
                list = JsonConvert.DeserializeObject<List<AdditionalContractInfo>>(row.additional_contract);
                if (list != null)
                {
                    foreach (var item in list)
                    {
                        // Each name has the form "№ {number} от {date}" followed by the note from
                        // TextIfChange. For example, number 5 with an extended term gives "№ 5 от
                        // {date} (срок действия договора продлен до {finish})".
                        result.Add(new ДопСоглашение
                        {
                            Наименование = $"№ {item.NumberContract} от {item.DateContract}{TextIfChange(item, row)}",
                            Оплата = ManagerProcedureTeamBO.SafeGetAdditionalContractAmount(item.Amount, item.PaymentType, item.Regularity).Trim()
                        });
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Builds the note appended to an additional agreement's name, or an empty string when
        /// there is nothing to note.
        /// </summary>
        private static string TextIfChange(AdditionalContractInfo contractInfo, ManagerProcedureTeamRow row)
        {
            string resultText = string.Empty;
            string changes = string.Empty;
            decimal amountOld = 0;
            if (!row.IsamountNull())
            {
                amountOld = row.amount;
            }

            decimal item = 0;
            // A missing or unparseable element amount counts as 0, and so does a null base amount
            // on the row. A change is reported only when both are non-zero and differ. For
            // example, base 1000 with element 1500 reports a change, while base 1000 with element
            // "abc" reports none.
            if (!string.IsNullOrEmpty(contractInfo.Amount))
            {
                decimal.TryParse(contractInfo.Amount, out item);
            }

            if (amountOld != 0 && item != 0)
            {
                if (amountOld != item)
                {
                    changes = "с " + contractInfo.DateStart + " изменен размер вознаграждения";
                }
            }

            string text = string.Empty;
            DateTime val = DateTime.MinValue;
            // The finish date is only checked for parseability. The note shows the stored string
            // unchanged, not the parsed value.
            if (!string.IsNullOrEmpty(contractInfo.DateFinish))
            {
                DateTime.TryParse(contractInfo.DateFinish, out val);
            }

            if (val != DateTime.MinValue)
            {
                text += "срок действия договора продлен до " + contractInfo.DateFinish;
            }

            // Both parts present give " (change, extension)", and one part alone gives " (that
            // part)", with a leading space so the note follows the date directly.
            if (!string.IsNullOrEmpty(changes) || !string.IsNullOrEmpty(text))
            {
                resultText = " (";
                if (!string.IsNullOrEmpty(changes))
                {
                    resultText += changes;
                }

                if (!string.IsNullOrEmpty(changes) && !string.IsNullOrEmpty(text))
                {
                    resultText = resultText + ", " + text;
                }
                else
                {
                    resultText += text;
                }

                resultText += ")";
            }

            return resultText;
        }
    }
}
