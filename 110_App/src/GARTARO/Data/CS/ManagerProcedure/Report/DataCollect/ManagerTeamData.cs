/*
 * Turns the procedure's team rows into report entries for the specialists and organisations
 * engaged, optionally dropping rows created after a report date. Collect maps each row's columns
 * into nested contract, term and payment objects, using ContractRepository for the composed texts.
 * Supplementary agreements are stored as JSON in the Phone column. GetAdditionalContractInfo
 * deserialises them and, through GetAdditionalContractChanges, appends a bracketed note on a
 * changed fee or a new end date to each agreement's title.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using App.Mail.Tracking;
using DataSync;
using TeamRow = CreditorRegistry.ManagerProcedureTeamDataSet.TeamRow;


namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class ManagerTeamData
    {
        public static Специалист[] Collect(Guid manProcId, DateTime? dateReport = null)
        {
            var managerTeamDataList = new List<Специалист>();

            var rows = ContractRepository.LoadContractSet(manProcId, null);
            foreach (TeamRow row in rows.TeamTable)
            {
                // Rows with no CreatedAt are kept, and so is every row when dateReport is null.
                if (!row.IsCreatedAtNull() && dateReport != null && row.CreatedAt > dateReport) continue;
                string name = string.Empty;
                // IsActive marks an organisation: its name is Name alone and its tax number comes
                // from Comment. Otherwise Name, Title and Description are joined with single
                // spaces and only the ends are trimmed later. A missing middle part therefore
                // leaves a double space inside; for example "A", empty, "C" gives "A  C".
                if (!row.IsActive)
                {
                    string fm = !row.IsTitleNull() ? row.Title : string.Empty;
                    string lm = !row.IsDescriptionNull() ? row.Description : string.Empty;
                    name = row.Name + " " + fm + " " + lm;
                }
                else
                {
                    name = !row.IsNameNull() ? row.Name : string.Empty;
                }
                // The contract start comes from ExpiresAt and the end date from UpdatedAt. A null
                // Phone gives an empty agreement array without calling the JSON parser.
                var managerTeamData = new Специалист
                {
                    Тип = row.IsActive ? "Организация" : "Специалист",
                    Аккредитация = !row.IsCategoryNull() ? row.Category : string.Empty,
                    Наименование = name.Trim(),
                    ИНН = row.IsActive ? (!row.IsCommentNull() ? row.Comment : string.Empty) : string.Empty,
                    Договор = new ДоговорСпециалиста
                    {
                        Наименование = !row.IsCodeNull() ? row.Code : string.Empty,
                        Номер = !row.IsTagNull() ? row.Tag : string.Empty,
                        Дата = !row.IsCreatedAtNull() ? DateFormatter.FormatDate(row.CreatedAt) : string.Empty,
                        Срок = new СрокиПоДоговру
                        {
                            Начало = !row.IsExpiresAtNull() ? DateFormatter.FormatDate(row.ExpiresAt) : string.Empty,
                            Конец = new ЗавершениеДоговора
                            {
                                Дата = !row.IsUpdatedAtNull() ? DateFormatter.FormatDate(row.UpdatedAt) : string.Empty,
                                Событие = !row.IsPathNull() ? row.Path : string.Empty
                            }
                        },
                        Сведения_о_договоре = ContractRepository.BuildAddressWithAdditionalContracts(row),
                        Доп_соглашения = row.IsPhoneNull() ? new ДопСоглашение[]{} : GetAdditionalContractInfo(row),
                        Расторжение_договора = ContractRepository.BuildTerminationAgreementText(row)
                    },
                    Оплата = new ПлатежнаяИнформация
                    {
                        Размер = !row.IsAmountNull() ? Convert.ToString(row.Amount) : string.Empty,
                        Вид_начисления = !row.IsQuantityNull() ? Convert.ToString(row.Quantity) : string.Empty,
                        Источник = !row.IsReferenceNull() ? row.Reference : string.Empty,
                        Сведения_об_оплате = ContractRepository.BuildPaymentText(row).Trim()
                    },
                    Вид_расходов = ContractRepository.BuildShortName(row),
                    Характер_услуг = !row.IsStatusNull() ? row.Status : string.Empty
                };
                managerTeamDataList.Add(managerTeamData);
            }
            return managerTeamDataList.ToArray();
        }

        private static ДопСоглашение[] GetAdditionalContractInfo(TeamRow row)
        {
            var result = new List<ДопСоглашение>();
            // Phone holds a JSON array of AdditionalContractInfo. The JSON literal null yields a
            // null list, which is treated as no agreements, while malformed text makes JsonConvert
            // throw.
            if (!row.IsPhoneNull())
            {
                var additionalContractInfoList = new System.Collections.Generic.List<OBVEVO.Domain.Procedures.AdditionalContractInfo>();
                additionalContractInfoList = Newtonsoft.Json.JsonConvert.DeserializeObject<System.Collections.Generic.List<OBVEVO.Domain.Procedures.AdditionalContractInfo>>(row.Phone);
                if (additionalContractInfoList != null)
                {
                    foreach (var additionalContractInfo in additionalContractInfoList)
                    {
                        // The title reads "№ <number> от <date>" followed by the change note,
                        // which is an empty string when nothing changed.
                        result.Add(new ДопСоглашение()
                        {
                            Наименование = $"№ {additionalContractInfo.NumberContract} от {additionalContractInfo.DateContract}{GetAdditionalContractChanges(additionalContractInfo, row)}",
                            Оплата = ContractRepository.BuildPaymentAmountText(additionalContractInfo.Amount, additionalContractInfo.PaymentType, additionalContractInfo.Regularity).Trim()
                        });
                    }
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Изменения на основном договоре. Основное отличии - одно изменение - одна строка.
        /// </summary>
        private static string GetAdditionalContractChanges(OBVEVO.Domain.Procedures.AdditionalContractInfo additionalContractInfo, TeamRow mptRow)
        {
            var result = string.Empty;
            var changesAmount = string.Empty;
            var changesFinish = string.Empty;

            var oldAmount = 0m;
            if (!mptRow.IsAmountNull())
            {
                oldAmount = mptRow.Amount;
            }

            var newAmount = 0m;
            if (!string.IsNullOrEmpty(additionalContractInfo.Amount))
            {
                decimal.TryParse(additionalContractInfo.Amount, out newAmount);
            }

            if (oldAmount != 0 && newAmount != 0 && oldAmount != newAmount)
            {
                changesAmount = "с " + additionalContractInfo.DateStart + " изменен размер вознаграждения";
            }

            var newFinish = DateTime.MinValue;
            if (!string.IsNullOrEmpty(additionalContractInfo.DateFinish))
            {
                DateTime.TryParse(additionalContractInfo.DateFinish, out newFinish);
            }

            if (newFinish != DateTime.MinValue)
            {
                changesFinish = "срок действия договора продлен до " + additionalContractInfo.DateFinish;
            }

            // The parts are wrapped in " (...)" and joined with ", " only when both exist. For
            // example, a row Amount of 1000, an agreement Amount of "1500" and a parseable
            // DateFinish give " (с <DateStart> изменен размер вознаграждения, срок действия
            // договора продлен до <DateFinish>)". With neither part the result stays an empty
            // string.
            if (!string.IsNullOrEmpty(changesAmount) || !string.IsNullOrEmpty(changesFinish))
            {
                result = " (";
                if (!string.IsNullOrEmpty(changesAmount))
                {
                    result += changesAmount;
                }
                if (!string.IsNullOrEmpty(changesAmount) && !string.IsNullOrEmpty(changesFinish))
                {
                    result += ", " + changesFinish;
                }
                else
                {
                    result += changesFinish;
                }
                result += ")";
            }
            return result;
        }
    }
}
