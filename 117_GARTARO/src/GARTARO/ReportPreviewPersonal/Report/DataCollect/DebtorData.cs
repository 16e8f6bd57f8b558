/*
 * Builds the debtor section of the report model, a Должник object. It can read stored data either
 * through business objects and DAOs, starting from a ManagerProcedure row, or from a prefetched
 * ManagerReportPreviewDataBuffer. Each Collect overload fills identity fields, addresses and
 * previous names first, then spouses, children, bank cards and bank accounts. An optional report
 * date is passed down so that events after that date are hidden or shown in their earlier state.
 * Accounts are built in plain mode or in period mode, chosen by whether the procedure row has a
 * complete account reporting period. Money is formatted as text, divided by 1000 when the
 * unit-in-thousands setting applies to the procedure's person type.
 */
using GARTARO.DBHelpers;
using GARTARO.Debtor.Main.DebtorFamily.Data;
using GARTARO.Debtor.Main.DebtorFamily.Helpers;
using GARTARO.NameDeclension.Core;
using GARTARO.PersonalProperty.Core;
using GARTARO.PersonalProperty.Core.Interfaces;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using GARTARO.ReportPreviewPersonal.Report.Models;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.DebtorFamily.Spouse;
using Spouse = OBVEVO.Domain.DebtorFamily.Spouse.Spouse;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using static OBVEVO.Data.DBCommon;
using static OBVEVO.Data.DeptorDS;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{

    /// <summary>
    /// Основные данные должника для файлов ссылочного XML
    /// </summary>
    public class DebtorData
    {
        /// <summary>
        /// Placeholder printed in a marriage contract sentence in place of a missing contract date,
        /// so the sentence still keeps a slot for the date.
        /// </summary>
        private const string safeDate = "__.__.____";

        /// <summary>
        /// Transaction type codes read from the ledger rows' transaction_type column. The balance
        /// and income calculations branch on them to decide which confirmation flag a row needs
        /// before it counts.
        /// </summary>
        private const int PaymentReceiptTransactionType = 1;
        private const int WithdrawalTransactionType = 2;
        private const int TransferTransactionType = 3;

        /// <summary>
        /// Коллекция персональных данных должника
        /// </summary>
        /// <param name="manProcRow">ManagerProcedure</param>
        public static Должник Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            // Reads the debtor by id through the business object; only the first row of the
            // returned Deptor table is used below.
            var dataSet = DataExchangeDeptorBO.GetById(manProcRow.deptor_id);

            // An unknown debtor id gives an empty table, and the whole section is then null rather
            // than a half-filled object, so callers must handle a null result.
            if (!dataSet.Deptor.Any())
            {
                return null;
            }

            var debtorRow = dataSet.Deptor[0];

            // Nullable columns are checked with the typed dataset's Is...Null methods before being
            // read, because reading a DBNull column through a typed row accessor throws. Missing
            // values become null properties.
            var debtor = new Должник()
            {
                Наименование = debtorRow.fullname,
                Сокращенное_наименование = DeptorBO.GetShortDebtorName(debtorRow),
                Наименование_без_предыдущего_ФИО = debtorRow.fullname,

                ИНН = debtorRow.IsinnNull() ? null : debtorRow.inn,
                ОКВЭД = debtorRow.IsokvedNull() ? null : Convert.ToString(debtorRow.okved),
                Категория = debtorRow.IscategoryNull() ? null : debtorRow.category,
                СНИЛС = debtorRow.IssnilsNull() ? null : debtorRow.snils,
                Дата_рождения = debtorRow.Isdate_birthNull()
                                    ? null
                                    : XMLModelDateHelper.GetDateString(debtorRow.date_birth),
                Место_рождения = debtorRow.Isplace_birthNull() ? null : debtorRow.place_birth,

                Предыдущие_ФИО = GerPreviousFIOList(debtorRow).ToArray(),
                Адрес_регистрации_по_месту_жительства = GetRegister(debtorRow),
                Адрес_фактический = GetFactic(debtorRow),

                Снят_с_регистрации_в_связи_со_смертью = debtorRow.deregistred,
                Пол_должника = debtorRow.sex
            };

            // The debtor is marked as an individual entrepreneur only when the OGRN column is both
            // non-null and non-empty; otherwise the flag and ОГРНИП keep their default values.
            if (!debtorRow.IsogrnNull() && !string.IsNullOrEmpty(debtorRow.ogrn))
            {
                debtor.Индивидуальный_предприниматель = true;
                debtor.ОГРНИП = debtorRow.ogrn;
            }

            // The genitive full name comes from the declension data resolved for this row. This
            // overload passes no connection, unlike the buffer overload, which opens one just for
            // this lookup.
            var debtorDeclension = DebtorDeclension.GetNameDeclension(debtorRow);
            debtor.НаименованиеРод = DeclensionUtils.GetFullName(debtorDeclension, Padezh.Genitive);

            debtor.Юридический_адрес = GetAdressJ(debtorRow);
            // Spouse and child helpers return null when nothing is recorded, and the ?. operator
            // keeps these properties null instead of turning them into empty arrays.
            debtor.Супруги = GetSpouses(debtorRow, dateReport)?.ToArray();
            debtor.Дети = GetChildren(debtorRow.deptor_id, dateReport)?.ToArray();

            // Cards are fetched by debtor id, but accounts need the whole procedure row, because
            // the choice of account mode and the ledger lookups depend on the procedure id and its
            // reporting period.
            debtor.Банковские_карты_должника = GetBankCardsByDebtorId(manProcRow.deptor_id, dateReport);
            debtor.Счета_должника = GetAccountsByProcedure(manProcRow, dateReport);

            return debtor;
        }

        /// <summary>
        /// Gives the same result as the row-based overload, but reads family, card, account,
        /// contact and ledger data from the prefetched buffer. This method itself opens a database
        /// connection just for the name declension.
        /// </summary>
        public static Должник Collect(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // A buffer without a debtor row yields null, matching the empty-table case of the
            // row-based overload.
            if (dataBuffer.DebtorRow == null)
            {
                return null;
            }

            var debtorRow = dataBuffer.DebtorRow;

            var debtor = new Должник()
            {
                Наименование = debtorRow.fullname,
                Сокращенное_наименование = DeptorBO.GetShortDebtorName(debtorRow),
                Наименование_без_предыдущего_ФИО = debtorRow.fullname,
                ИНН = debtorRow.IsinnNull() ? null : debtorRow.inn,
                ОКВЭД = debtorRow.IsokvedNull() ? null : Convert.ToString(debtorRow.okved),
                Категория = debtorRow.IscategoryNull() ? null : debtorRow.category,
                СНИЛС = debtorRow.IssnilsNull() ? null : debtorRow.snils,
                Дата_рождения = debtorRow.Isdate_birthNull()
                                    ? null
                                    : XMLModelDateHelper.GetDateString(debtorRow.date_birth),
                Место_рождения = debtorRow.Isplace_birthNull() ? null : debtorRow.place_birth,

                Предыдущие_ФИО = GerPreviousFIOList(debtorRow).ToArray(),
                Адрес_регистрации_по_месту_жительства = GetRegister(debtorRow),
                Адрес_фактический = GetFactic(debtorRow),

                Снят_с_регистрации_в_связи_со_смертью = debtorRow.deregistred,
                Пол_должника = debtorRow.sex
            };

            if (!debtorRow.IsogrnNull() && !string.IsNullOrEmpty(debtorRow.ogrn))
            {
                debtor.Индивидуальный_предприниматель = true;
                debtor.ОГРНИП = debtorRow.ogrn;
            }

            // The connection is opened from configuration and disposed by the using block right
            // after the declension lookup, so it is not held while the rest of the debtor is
            // built.
            using (var connection = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                var debtorDeclension = DebtorDeclension.GetNameDeclension(debtorRow, null, connection);
                debtor.НаименованиеРод = DeclensionUtils.GetFullName(debtorDeclension, Padezh.Genitive);
            }

            debtor.Юридический_адрес = GetAdressJ(debtorRow);
            // Spouses and children are taken from the buffer's family list; the helpers filter it
            // by relationship type.
            debtor.Супруги = GetSpouses(dataBuffer, dateReport)?.ToArray();
            debtor.Дети = GetChildren(dataBuffer, dateReport)?.ToArray();

            // Card and account builders read the buffer's datasets. The account builder still
            // picks period or plain mode from the buffer's procedure row.
            debtor.Банковские_карты_должника = GetBankCardsFromBuffer(dataBuffer, dateReport);
            debtor.Счета_должника = GetAccountsFromBuffer(dataBuffer, dateReport);


            return debtor;
        }
        
        /// <summary>
        /// Selects family entries marked as spouses and maps them to domain Spouse objects through
        /// a SpouseAdapter bound to the debtor id. It then hands them, with the debtor's sex, to
        /// the shared list builder. Returns null when no spouse entry exists.
        /// </summary>
        public static IEnumerable<Супруг> GetSpouses(ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var spouseModel = dataBuffer.DebtorFamilies.Where(x => x.Relationship == RelationshipType.Spouse);

            if (!spouseModel.Any())
            {
                return null;
            }

            var adapter = new SpouseAdapter(dataBuffer.DebtorRow.deptor_id).MapToSpouseList(spouseModel);

            return GetSpouses(adapter, dataBuffer.DebtorRow.sex, dateReport);
        }

        /// <summary>
        /// Database variant: loads the debtor's spouses through DebtorFamilyDAO on the global
        /// connection. Returns null when the DAO yields none, so the list builder is only called
        /// with at least one spouse.
        /// </summary>
        public static IEnumerable<Супруг> GetSpouses(DeptorRow debtorRow, DateTime? dateReport = null)
        {
            var adapter = new SpouseAdapter(debtorRow.deptor_id);
            var debtFamly = new DebtorFamilyDAO(DB.g_Connection).GetSpousesByDebtorId(
                                debtorRow.deptor_id, null);

            if (debtFamly.Count > 0)
            {
                return GetSpouses(adapter.MapToSpouseList(debtFamly), debtorRow.sex, dateReport);
            }
            return null;
        }

        /// <summary>
        /// Loads all dependents of the debtor through the DAO on the global connection; the private
        /// overload then keeps only entries whose relationship is Child.
        /// </summary>
        public static IEnumerable<Ребёнок> GetChildren(Guid debtorId, DateTime? dateReport = null)
        {
            var data = new DebtorFamilyDAO(DB.g_Connection).GetDependentsByDebtorId(debtorId, null);
            return GetChildren(data, dateReport);
        }

        /// <summary>
        /// Builds the spouse list in three stages. First it maps spouses, handling those with a
        /// dated marriage contract before the rest. Next it flags one current spouse. Finally it
        /// orders the result with dated marriages first, ascending, and undated ones last. Returns
        /// null for a null or empty input; spouses married after the report date are dropped by
        /// GetSpouse.
        /// </summary>
        public static IEnumerable<Супруг> GetSpouses(
            IList<Spouse> spousesList, bool debtorSex, DateTime? dateReport = null)
        {
            if (spousesList != null && spousesList.Count > 0)
            {
                var spouseXmlList = new List<Супруг>();
                // The grouping key is true when a contract date exists. Ordering by Key == false
                // puts the true group first, because false sorts before true. Example: spouse A
                // with a contract date and spouse B without one are processed A, then B.
                foreach (var spouseGroupe in spousesList.GroupBy(x =>
                                    x.MarriageContract != null && x.MarriageContract.Date.HasValue).
                                                        OrderBy(x => x.Key == false))
                {
                    // Every spouse in this group has a non-null MarriageContract with a date, so
                    // ordering by Date.Value cannot meet a missing value.
                    if (spouseGroupe.Key)
                    {
                        // Заключен Брачный договор
                        foreach (var spose in spouseGroupe.OrderBy(y => y.MarriageContract.Date.Value))
                        {
                            var spouseXml = GetSpouse(spose, debtorSex, dateReport);

                            if (spouseXml != null)
                            {
                                spouseXmlList.Add(spouseXml);
                            }
                        }
                    }
                    else
                    {
                        // Не заключен Брачный договор
                        foreach (var spose in spouseGroupe)
                        {
                            // A contract counts as recorded but undated when it has a name or a
                            // number. Such spouses still get contract fields, with the placeholder
                            // date in the sentence. Spouses whose contract has no name, number or
                            // date get no contract fields at all.
                            bool isContract = spose.MarriageContract != null &&
                                                (!string.IsNullOrEmpty(spose.MarriageContract.Name) ||
                                                !string.IsNullOrEmpty(spose.MarriageContract.Number));

                            if (isContract)
                            {
                                spose.MarriageContract.Date = null;
                            }

                            // isContract is passed as the contract flag, so in this group
                            // GetSpouse fills contract fields only for spouses with a named or
                            // numbered contract.
                            var spouseXml = GetSpouse(spose, debtorSex, dateReport, isContract);

                            if (spouseXml != null)
                            {
                                spouseXmlList.Add(spouseXml);
                            }
                        }
                    }
                }

                // A current spouse is looked for only if some spouse is married, not divorced and
                // not widowed as of the report date. GetSpouse has already cleared divorce and
                // death dates that lie after that date.
                if (spouseXmlList.Any(x => x.Брак_заключен_дата.HasValue &&
                                            !x.Брак_расторгнут_дата.HasValue &&
                                            !x.Дата_смерти_супруга.HasValue))
                {
                    // The pick takes the most recent marriage without a divorce date and does not
                    // look at death dates. ToArray materialises the sorted sequence before
                    // filtering. Example: an earlier marriage with a divorce and a later one
                    // without gives the later spouse the current flag.
                    var spouseCurrent = spouseXmlList.Where(x => x.Брак_заключен_дата.HasValue).
                                        OrderByDescending(x => x.Брак_заключен_дата).
                                        ToArray().
                                        Where(x => !x.Брак_расторгнут_дата.HasValue).
                                        FirstOrDefault();

                    if (spouseCurrent != null)
                    {
                        spouseCurrent.Текущий_супруг = true;
                    }
                }

                // OrderByDescending on HasValue puts dated marriages before undated ones, and
                // ThenBy sorts the dated ones ascending. The stable sort keeps the processing
                // order among undated ones.
                return spouseXmlList.OrderByDescending(x => x.Брак_заключен_дата.HasValue).
                                    ThenBy(x => x.Брак_заключен_дата);
            }
            return null;
        }

        /// <summary>
        /// Maps one domain spouse to the report model as seen on dateReport. The contract flag
        /// defaults to true; the caller passes false when a dateless contract has neither name nor
        /// number.
        /// </summary>
        private static Супруг GetSpouse(
            Spouse spose, bool debtorSex, DateTime? dateReport = null, bool contract = true)
        {
            Супруг spouseXml = new Супруг();

            spouseXml.Имя = spose.FirstName;
            spouseXml.Фамилия = spose.LastName;
            spouseXml.Отчество = spose.MiddleName;
            // Both case forms decline the same "Last First Middle" string built by GetFIO, and
            // both pass the debtor's sex to the declension helper.
            spouseXml.ФИО_творительный_падеж =
                GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(
                    GetFIO(spose), Padezh.Ablative, debtorSex);
            spouseXml.ФИО_родительный_падеж =
                GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(
                    GetFIO(spose), Padezh.Genitive, debtorSex);

            spouseXml.Дата_смерти_супруга = spose.DeathDataEntry?.DeathDate;

            spouseXml.Брак_заключен_дата = GetMarriageDate(spose);
            // A marriage registered after the report date did not exist on that date, so the whole
            // spouse is dropped (null) and the list builder skips it. Example: a report date
            // earlier than the marriage certificate date omits that spouse.
            if (dateReport != null && spouseXml.Брак_заключен_дата != null &&
                dateReport < spouseXml.Брак_заключен_дата)
            {
                return null;
            }

            // Divorce and death after the report date are cleared instead of dropping the spouse,
            // so the marriage appears intact on that date. The current-spouse check in the list
            // builder relies on these cleared values.
            spouseXml.Брак_расторгнут_дата = GetDivorceDate(spose);
            if (dateReport != null && spouseXml.Брак_расторгнут_дата != null &&
                dateReport < spouseXml.Брак_расторгнут_дата)
            {
                spouseXml.Брак_расторгнут_дата = null;
            }

            if (dateReport != null && spouseXml.Дата_смерти_супруга != null &&
                dateReport < spouseXml.Дата_смерти_супруга)
            {
                spouseXml.Дата_смерти_супруга = null;
            }

            // Contract date and sentence are filled only when requested. GetMarriageContract
            // returns null for a contract concluded after the report date, while the date field is
            // still set here.
            if (contract)
            {
                spouseXml.Брачный_договор_дата = GetMarriageContractDate(spose);
                spouseXml.Брачный_договор_формулировка = GetMarriageContract(spose, debtorSex, dateReport);
            }

            return spouseXml;
        }

        /// <summary>
        /// Joins last, first and middle name with single spaces, treating null or empty parts as
        /// empty strings. Trim removes the spaces left at either end by missing outer parts.
        /// </summary>
        private static string GetFIO(Spouse spose)
        {
            var lastName = string.IsNullOrEmpty(spose.LastName) ? string.Empty : spose.LastName;
            var firstName = string.IsNullOrEmpty(spose.FirstName) ? string.Empty : spose.FirstName;
            var middleName = string.IsNullOrEmpty(spose.MiddleName) ? string.Empty : spose.MiddleName;
            return string.Format("{0} {1} {2}", lastName, firstName, middleName).Trim();
        }

        /// <summary>
        /// Returns null for a null source or when no Child entries exist. Otherwise it returns a
        /// list, which is empty if every child was born after the report date. Children without a
        /// birth date are always kept.
        /// </summary>
        private static IEnumerable<Ребёнок> GetChildren(
            IEnumerable<DebtorFamilyModel> dependents, DateTime? dateReport = null)
        {
            if(dependents == null)
            {
                return null;
            }
            var children = dependents.Where(x => x.Relationship == RelationshipType.Child);
            if (children.Any())
            {
                var childrenList = new List<Ребёнок>();
                foreach (var child in children)
                {
                    // The mapped child is used here to read its birth date for the filter; a child
                    // born after dateReport is skipped.
                    Ребёнок dep = GetChild(child);

                    if (dateReport != null && dep.Дата_рождения != null && dep.Дата_рождения > dateReport)
                    {
                        continue;
                    }

                    childrenList.Add(GetChild(child));
                }

                return childrenList;
            }
            return null;
        }

        /// <summary>
        /// Buffer variant with the same filtering and the same null or list results as the overload
        /// above, reading the buffer's family list.
        /// </summary>
        private static IEnumerable<Ребёнок> GetChildren(
            ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var children = dataBuffer.DebtorFamilies.Where(x => x.Relationship == RelationshipType.Child);

            if (children.Any())
            {
                var childrenList = new List<Ребёнок>();
                foreach (var child in children)
                {
                    Ребёнок dep = GetChild(child);

                    if (dateReport != null && dep.Дата_рождения != null && dep.Дата_рождения > dateReport)
                    {
                        continue;
                    }

                    childrenList.Add(GetChild(child));
                }

                return childrenList;
            }
            return null;
        }

        /// <summary>
        /// The birth date comes from the passport data when present. Without a passport the child
        /// has no birth date and passes any report-date filter.
        /// </summary>
        private static Ребёнок GetChild(DebtorFamilyModel dependent)
        {
            return new Ребёнок()
            {
                Имя = dependent.Firstname,
                Фамилия = dependent.Lastname,
                Отчество = dependent.Middlename,
                Дата_рождения = dependent.Passport?.BirthDate,
            };
        }

        /// <summary>
        /// Builds the debtor's previous full names from the stored JSON list and fills blank parts
        /// from the entry processed before it, starting with the current name. The list order
        /// therefore matters, because each entry inherits from its predecessor. Returns an empty
        /// list, never null.
        /// </summary>
        public static IEnumerable<ФИО> GerPreviousFIOList(DeptorRow debtorRow)
        {
            var previousFIOs = new List<ФИО>();

            var prevFios = GetPreviousNames(debtorRow);

            if (!prevFios.Any())
            {
                return previousFIOs;
            }

            // The current name parts, trimmed and empty when null, seed the fill-in chain for the
            // first previous name.
            var nextFolowing = new ФИО()
            {
                Фамилия = debtorRow.Islast_nameNull() ? string.Empty : debtorRow.last_name.Trim(),
                Имя = debtorRow.Isfirst_nameNull() ? string.Empty : debtorRow.first_name.Trim(),
                Отчество = debtorRow.Ismiddle_nameNull() ? string.Empty : debtorRow.middle_name.Trim()
            };

            foreach (var prevFio in prevFios)
            {
                var xmlFio = new ФИО();

                // A blank previous last name is replaced by the last name of the entry processed
                // before it, which is the current name for the first entry.
                var last = prevFio.Lastname.Trim();
                if (string.IsNullOrEmpty(last))
                {
                    last = nextFolowing.Фамилия.Trim();
                }
                xmlFio.Фамилия = last;

                var first = (prevFio.Firstname ?? string.Empty).Trim();
                // The middle name is inherited only when the first name is also blank; if a first
                // name is given, a blank middle name stays blank. Example: current name "X Y Z"
                // and a previous entry with only last name "W" give "W Y Z". A previous entry with
                // last name "W" and first name "V" gives "W V" with an empty middle name.
                if (string.IsNullOrEmpty(first))
                {
                    first = nextFolowing.Имя.Trim();

                    xmlFio.Имя = first;

                    var middle = (prevFio.Middlename ?? string.Empty).Trim();
                    if (string.IsNullOrEmpty(middle))
                    {
                        middle = nextFolowing.Отчество.Trim();
                    }

                    xmlFio.Отчество = middle;
                }
                else
                {
                    xmlFio.Имя = first;
                    xmlFio.Отчество = (prevFio.Middlename ?? string.Empty).Trim();
                }

                previousFIOs.Add(xmlFio);

                // The filled entry becomes the source for the next one, so inherited parts cascade
                // down the list.
                nextFolowing = xmlFio;
            }

            return previousFIOs;
        }

        /// <summary>
        /// Deserialises the JSON stored in previous_fio_list. A null column, a JSON null or
        /// unparsable JSON all yield an empty list instead of an exception.
        /// </summary>
        private static IEnumerable<DebtorFIO> GetPreviousNames(DeptorRow debtorRow)
        {
            var prnFio = new List<DebtorFIO>();

            if (debtorRow.Isprevious_fio_listNull())
            {
                return prnFio;
            }
            try
            {
                prnFio = JsonConvert.DeserializeObject<List<DebtorFIO>>(
                                                        debtorRow.previous_fio_list) ?? new List<DebtorFIO>();
            }
            catch
            {
                return prnFio;
            }

            return prnFio;
        }

        /// <summary>
        /// Registration address from the first address column set (post_index, region1, city,
        /// a_address). Null or empty columns become empty strings and the others are trimmed, so
        /// every field of the result is non-null.
        /// </summary>
        private static Адрес GetRegister(DeptorRow debtorRow)
        {
            Адрес adr = new Адрес();
            if (debtorRow.Ispost_indexNull() || string.IsNullOrEmpty(debtorRow.post_index))
            {
                adr.Индекс = string.Empty;
            }
            else
            {
                adr.Индекс = debtorRow.post_index.Trim();
            }
            if (debtorRow.Isregion1Null() || string.IsNullOrEmpty(debtorRow.region1))
            {
                adr.Субъект_РФ = string.Empty;
            }
            else
            {
                adr.Субъект_РФ = debtorRow.region1.Trim();
            }
            if (debtorRow.IscityNull() || string.IsNullOrEmpty(debtorRow.city))
            {
                adr.Населенный_пункт = string.Empty;
            }
            else
            {
                adr.Населенный_пункт = debtorRow.city.Trim();
            }
            if (debtorRow.Isa_addressNull() || string.IsNullOrEmpty(debtorRow.a_address))
            {
                adr.Улица = string.Empty;
            }
            else
            {
                adr.Улица = debtorRow.a_address.Trim();
            }
            return adr;
        }

        /// <summary>
        /// Actual-residence address from the second column set (post_index2, region2, city2,
        /// a_address2), with the same null-to-empty and trimming rules as GetRegister.
        /// </summary>
        private static Адрес GetFactic(DeptorRow debtorRow)
        {
            Адрес adr = new Адрес();
            if (debtorRow.Ispost_index2Null() || string.IsNullOrEmpty(debtorRow.post_index2))
            {
                adr.Индекс = string.Empty;
            }
            else
            {
                adr.Индекс = debtorRow.post_index2.Trim();
            }
            if (debtorRow.Isregion2Null() || string.IsNullOrEmpty(debtorRow.region2))
            {
                adr.Субъект_РФ = string.Empty;
            }
            else
            {
                adr.Субъект_РФ = debtorRow.region2.Trim();
            }
            if (debtorRow.Iscity2Null() || string.IsNullOrEmpty(debtorRow.city2))
            {
                adr.Населенный_пункт = string.Empty;
            }
            else
            {
                adr.Населенный_пункт = debtorRow.city2.Trim();
            }
            if (debtorRow.Isa_address2Null() || string.IsNullOrEmpty(debtorRow.a_address2))
            {
                adr.Улица = string.Empty;
            }
            else
            {
                adr.Улица = debtorRow.a_address2.Trim();
            }
            return adr;
        }

        /// <summary>
        /// Produces one labelled address line. The registration address, formatted in full form, is
        /// used when it yields any text. Otherwise the line is an actual-residence line built from
        /// region2 alone, or a blank underscore placeholder when region2 is null.
        /// </summary>
        private static string GetAdressJ(DeptorRow debtorRow)
        {
            var adrStrR = StringUtils.Address(debtorRow.Ispost_indexNull() ? null : debtorRow.post_index,
                debtorRow.Isregion1Null() ? null : debtorRow.region1,
                debtorRow.IscityNull() ? null : debtorRow.city,
                debtorRow.Isa_addressNull() ? null : debtorRow.a_address, StringUtils.AddressForm.Full);
            var adrStrF = debtorRow.Isregion2Null() ?
                "Фактическое место жительства: ______________" :
                string.Format("Фактическое место жительства: {0}", debtorRow.region2);
            // Example: empty registration columns and region2 "R" give "Фактическое место
            // жительства: R". Any non-empty registration text wins over the actual address.
            var adr = string.IsNullOrEmpty(adrStrR) ?
                    adrStrF :
                    string.Format("Регистрация по месту жительства: {0}", adrStrR);

            return adr;
        }
      
        /// <summary>
        /// The marriage date comes from the marriage certificate. A missing certificate or date
        /// gives null, which the spouse ordering treats as an undated marriage.
        /// </summary>
        private static DateTime? GetMarriageDate(OBVEVO.Domain.DebtorFamily.Spouse.Spouse spose)
        {
            if (spose.MarriageCert != null && spose.MarriageCert.Date != null)
            {
                return spose.MarriageCert.Date.Value;
            }
            return null;
        }

        /// <summary>
        /// The divorce date comes from the divorce certificate; it is null when the certificate or
        /// its date is missing.
        /// </summary>
        private static DateTime? GetDivorceDate(OBVEVO.Domain.DebtorFamily.Spouse.Spouse spose)
        {
            if (spose.DivorceCert != null && spose.DivorceCert.Date != null)
            {
                return spose.DivorceCert.Date.Value;
            }
            return null;
        }

        /// <summary>
        /// The contract date is null when there is no contract or no date. It feeds both the date
        /// field and the contract sentence.
        /// </summary>
        private static DateTime? GetMarriageContractDate(OBVEVO.Domain.DebtorFamily.Spouse.Spouse spose)
        {
            if (spose.MarriageContract != null && spose.MarriageContract.Date != null)
            {
                return spose.MarriageContract.Date.Value;
            }
            return null;
        }

        /// <summary>
        /// Builds the sentence "&lt;name&gt; № &lt;number&gt;, заключен &lt;date&gt; г. с
        /// &lt;spouse in ablative case&gt;". "Брачный договор" is used when the name is blank, the
        /// number part is skipped when empty, and the placeholder is printed when the date is
        /// missing. Returns null for a contract dated after the report date.
        /// </summary>
        private static string GetMarriageContract(OBVEVO.Domain.DebtorFamily.Spouse.Spouse spose, bool debtorSex, DateTime? dateReport = null)
        {
            DateTime? marriageContrDate = GetMarriageContractDate(spose);

            if (dateReport != null && marriageContrDate != null && dateReport < marriageContrDate)
            {
                return null;
            }

            StringBuilder marriageContract = new StringBuilder();

            if (spose.MarriageContract != null)
            {

                marriageContract.Append(string.IsNullOrEmpty(spose.MarriageContract.Name) ?
                            "Брачный договор" : spose.MarriageContract.Name);

                if (!string.IsNullOrEmpty(spose.MarriageContract.Number))
                {
                    marriageContract.AppendFormat(" № {0}", spose.MarriageContract.Number);
                }

                marriageContract.Append(", заключен ");
                // Example: a blank name, number "5" and no date give "Брачный договор № 5,
                // заключен __.__.____ г. с" followed by the declined spouse name.
                marriageContract.AppendFormat("{0} г. ",
                    (marriageContrDate == null ? safeDate : marriageContrDate.Value.ToShortDateString()));
                marriageContract.AppendFormat("с {0}",
                        GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(
                        spose.LastName, spose.FirstName, spose.MiddleName, Padezh.Ablative, debtorSex));
            }
            else
            {
                // With no contract object at all, the generic sentence with the placeholder date
                // is produced.
                marriageContract.Append("Брачный договор, заключен ");
                marriageContract.AppendFormat("{0} г. ", safeDate);
                marriageContract.AppendFormat("с {0}",
                      GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(
                      spose.LastName, spose.FirstName, spose.MiddleName, Padezh.Ablative, debtorSex));
            }

            return marriageContract.ToString();
        }

        /// <summary>
        /// Коллекция банковских карт должника
        /// </summary>
        /// <param name="IdDebitor">Идентификатор должника</param>
        internal static Карта[] GetBankCardsByDebtorId(Guid IdDebitor, DateTime? dateReport = null)
        {
            // Reads the debtor's cards and maps each row to a report card whose status text
            // reflects the report date. An empty table returns an empty array, not null.
            var dataSet = DebtorBankCardBO.GetByDebtorId(IdDebitor);

            var cards = new List<Карта>();
            if (dataSet.DebtorBankCard.Count == 0)
            {
                return cards.ToArray();
            }

            foreach (var debtorCard in dataSet.DebtorBankCard)
            {
                var status = string.Empty;

                // card_status is cast directly to CardStatus. Values other than Active, Closed and
                // Blocked leave the status text empty, so the result text is "Банковская карта "
                // with nothing after it.
                var cardStat = (CardStatus)debtorCard.card_status;

                DateTime? datechandesc = null;
                if (!debtorCard.Isstatus_changed_dateNull())
                {
                    datechandesc = debtorCard.status_changed_date;
                }
                switch (cardStat)
                {
                    case CardStatus.Active:
                        status = "активна";
                        break;
                    case CardStatus.Closed:
                        // A card closed after the report date was still active on that date, so it
                        // is shown as active. Without a status change date or a report date, the
                        // stored status is used. Example: a status change date later than the
                        // report date gives "Банковская карта активна".
                        if (datechandesc != null && dateReport != null && debtorCard.status_changed_date > dateReport)
                        {
                            status = "активна";
                        }
                        else
                        {
                            status = "закрыта";
                        }
                        break;
                    // Blocking follows the same report-date rule as closing.
                    case CardStatus.Blocked:
                        if (datechandesc != null && dateReport != null && debtorCard.status_changed_date > dateReport)
                        {
                            status = "активна";
                        }
                        else
                        {
                            status = "заблокирована";
                        }
                        break;
                }

                // Состояние_карты keeps the stored enum value even when the text shows the card as
                // active on the report date.
                cards.Add(new Карта()
                {
                    Наименование_банка = debtorCard.bank_name,
                    Адрес_банка = debtorCard.bank_address,
                    Номер_карты = debtorCard.card_num,
                    Срок_действия = debtorCard.card_exp_date,
                    Действия_по_карте = debtorCard.comments,
                    Результат_действий = $"Банковская карта {status}",
                    Состояние_карты = cardStat,
                    Дата_изменения_статуса_карты = datechandesc
                });
            }

            return cards.ToArray();
        }

        /// <summary>
        /// Коллекция банковских карт должника
        /// </summary>
        /// <param name="dataBuffer">Буфер данных отчета</param>
        internal static Карта[] GetBankCardsFromBuffer(
            ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Buffer variant with the same status rules, reading cards from the buffer's
            // prefetched dataset.
            var dataSet = dataBuffer.DebtorBankCardDS;

            var cards = new List<Карта>();
            if (dataSet.DebtorBankCard.Count == 0)
            {
                return cards.ToArray();
            }

            foreach (var debtorCard in dataSet.DebtorBankCard)
            {
                var status = string.Empty;

                var cardStat = (CardStatus)debtorCard.card_status;

                DateTime? datechandesc = null;
                if (!debtorCard.Isstatus_changed_dateNull())
                {
                    datechandesc = debtorCard.status_changed_date;
                }
                switch (cardStat)
                {
                    case CardStatus.Active:
                        status = "активна";
                        break;
                    case CardStatus.Closed:
                        if (datechandesc != null && dateReport != null && debtorCard.status_changed_date > dateReport)
                        {
                            status = "активна";
                        }
                        else
                        {
                            status = "закрыта";
                        }
                        break;
                    case CardStatus.Blocked:
                        if (datechandesc != null && dateReport != null && debtorCard.status_changed_date > dateReport)
                        {
                            status = "активна";
                        }
                        else
                        {
                            status = "заблокирована";
                        }
                        break;
                }

                cards.Add(new Карта()
                {
                    Наименование_банка = debtorCard.bank_name,
                    Адрес_банка = debtorCard.bank_address,
                    Номер_карты = debtorCard.card_num,
                    Срок_действия = debtorCard.card_exp_date,
                    Действия_по_карте = debtorCard.comments,
                    Результат_действий = $"Банковская карта {status}",
                    Состояние_карты = cardStat,
                    Дата_изменения_статуса_карты = datechandesc
                });
            }

            return cards.ToArray();
        }

        /// <summary>
        /// Коллекция банковских счетов должника
        /// </summary>
        /// <param name="manProcRow">ManagerProcedure</param>
        internal static Счет[] GetAccountsByProcedure(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            // Plain mode is used when either end of the account reporting period is missing. Only
            // a complete period switches to the mode that adds period income and computes balances
            // at the period end.
            if (manProcRow.Isaccounts_report_au_period_startNull() ||
                manProcRow.Isaccounts_report_au_period_endNull())
            {
                return GetAccounts(manProcRow.manproc_id, manProcRow.deptor_id, dateReport);
            }
            else
            {
                return GetAccountsBalance(manProcRow, dateReport);
            }
        }

        internal static Счет[] GetAccountsFromBuffer(
            ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            // Makes the same mode choice, based on the buffer's procedure row.
            if (dataBuffer.ManagerProcedureRow.Isaccounts_report_au_period_startNull() ||
                dataBuffer.ManagerProcedureRow.Isaccounts_report_au_period_endNull())
            {
                return GetAccounts(dataBuffer, dateReport);
            }
            else
            {
                return GetAccountsBalance(dataBuffer, dateReport);
            }
        }

        /// <summary>
        /// Plain mode: for each debtor account opened by the report date, collects bank details,
        /// the formatted number, the balance as of the report date, closing information and
        /// notification texts. Ledger data and personal-property items are loaded once per call and
        /// shared by every account's balance calculation.
        /// </summary>
        private static Счет[] GetAccounts(Guid idManagerProcedure, Guid idDebitor, DateTime? dateReport = null)
        {
            var dataSet = DeptorAccountBO.GetByDeptorId(idDebitor);
            var accounts = new List<Счет>();
            if (dataSet.DeptorAccount.Count == 0)
            {
                return accounts.ToArray();
            }

            // Ledger accounts and internal transactions of the procedure are loaded once here and
            // passed to GetBalansAccount for every debtor account.
            var dataSetAccount = AccountBO.GetAll(idManagerProcedure);
            var dataSetInternal = AccountTransactionBO.GetAll(idManagerProcedure, Guid.Empty, true);

            var personalPropertySystem = new PersonalPropertyController(DB.g_Connection);
            var personalProperties = personalPropertySystem.GetPersonalPropertyListByGroup(
                                        idManagerProcedure, PersonalPropertyGroupsHelper.ACCOUNTS_GROUP);
            var accountItemsFull = new List<AccountItem>();

            // Only personal-property items in the cash-in-account subgroup that are linked to a
            // debtor account are kept. GetBalansAccount uses their Balance values as a fallback
            // balance.
            foreach (var item in personalProperties)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(item.ItemInfo);

                if (accountItem.AccountItemSubGroup == (int)AccountItem.CashSubGroup.CashInaccount &&
                    accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItemsFull.Add(accountItem);
                }
            }

            // An account is included when it has no open date, when no report date is given, or
            // when the account was opened on or before the report date.
            foreach (var deptAccount in dataSet.DeptorAccount.Where(x => x.Isopen_dateNull() ||
                   dateReport == null || x.open_date <= dateReport))
            {
                // Bank details come from the account's contact record; the first row of the
                // returned table is used.
                var contactBank = ContactBO.GetById(deptAccount.account_contact_id).Contact[0];

                // The close/block column shows "-" for an account that is neither blocked nor
                // closed. Otherwise the blocked date, if set, overrides the close date, and an
                // empty string remains when neither date is stored. Unlike the other texts, this
                // column ignores the report date.
                var dateClose = string.Empty;
                if (!deptAccount.is_blocked && !deptAccount.is_close)
                {
                    dateClose = "-";
                }
                else
                {
                    if (!deptAccount.Isclose_dateNull())
                    {
                        dateClose = deptAccount.close_date.ToShortDateString();
                    }

                    if (!deptAccount.Isblocked_dateNull())
                    {
                        dateClose = deptAccount.blocked_date.ToShortDateString();
                    }
                }

                // The displayed bank name prefers the contact's short name and falls back to the
                // account's full bank name. The full and short name columns are also filled
                // separately, with empty strings for nulls.
                var bankAccount = new Счет()
                {
                    Наименование_банка = !contactBank.IsshortnameNull() && !string.IsNullOrEmpty(contactBank.shortname) ? contactBank.shortname : deptAccount.bank_fullname,
                    Полное_наименование_банка = deptAccount.Isbank_fullnameNull() ? string.Empty : deptAccount.bank_fullname,
                    Сокр_наименование_банка = contactBank.IsshortnameNull() ? string.Empty : contactBank.shortname,
                    Адрес_банка = StringUtils.GetFullAddress(contactBank.post_index,
                                                            contactBank.region1,
                                                            contactBank.city,
                                                             contactBank.a_address),
                    Тип_и_номер_счета = GetNumberAccount(deptAccount),
                    Остаток_на_счете = GetBalansAccount(idManagerProcedure, deptAccount, accountItemsFull, dataSetAccount, dataSetInternal, dateReport),
                    Дата_открытия_счета = !deptAccount.Isopen_dateNull() ?
                                            deptAccount.open_date.ToShortDateString() :
                                            string.Empty,
                    Дата_закрытия_блокировки_счета = dateClose,
                    Информация_о_закрытии = GetInfopClose(deptAccount, dateReport),
                    Признак_основного_счёта = deptAccount.is_active
                };

                // GetActionOnAccount fills the two texts through ref parameters and resets both
                // itself, so the initial values here do not matter.
                string Действия_по_счету = string.Empty;
                string Результат_действий = string.Empty;
                GetActionOnAccount(deptAccount, ref Действия_по_счету, ref Результат_действий, dateReport);

                bankAccount.Действия_по_счету = Действия_по_счету;
                bankAccount.Результат_действий = Результат_действий;

                accounts.Add(bankAccount);
            }

            // Accounts with the is_active flag come first, then rows are sorted by displayed bank
            // name.
            return accounts.ToArray().OrderByDescending(x => x.Признак_основного_счёта)
                                     .ThenBy(x => x.Наименование_банка)
                                     .ToArray();
        }

        /// <summary>
        /// Buffer version of plain mode, with contacts, ledger data and personal-property items
        /// taken from the buffer instead of business objects; the filtering and ordering rules are
        /// the same.
        /// </summary>
        private static Счет[] GetAccounts(
            ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var dataSet = dataBuffer.DebtorAccountDS;
            var accounts = new List<Счет>();
            if (dataSet.DeptorAccount.Count == 0)
            {
                return accounts.ToArray();
            }

            var dataSetAccount = dataBuffer.AccountDS;
            var dataSetInternal = dataBuffer.InternalDS;            

            var personalProperties =
                                dataBuffer.GetPersonalPropertyItemsByGroupId(
                                        PersonalPropertyGroupsHelper.ACCOUNTS_GROUP);

            var accountItemsFull = new List<AccountItem>();

            foreach (var item in personalProperties)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(item.ItemInfo);

                if (accountItem.AccountItemSubGroup == (int)AccountItem.CashSubGroup.CashInaccount &&
                    accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItemsFull.Add(accountItem);
                }
            }

            foreach (var deptAccount in dataSet.DeptorAccount.Where(x => x.Isopen_dateNull() ||
                   dateReport == null || x.open_date <= dateReport))
            {
                // The contact row is looked up in the buffer by the account's contact id.
                var contactBank = dataBuffer.ContactDsGetById(deptAccount.account_contact_id);

                var dateClose = string.Empty;
                if (!deptAccount.is_blocked && !deptAccount.is_close)
                {
                    dateClose = "-";
                }
                else
                {
                    if (!deptAccount.Isclose_dateNull())
                    {
                        dateClose = deptAccount.close_date.ToShortDateString();
                    }

                    if (!deptAccount.Isblocked_dateNull())
                    {
                        dateClose = deptAccount.blocked_date.ToShortDateString();
                    }
                }

                var bankAccount = new Счет()
                {
                    Наименование_банка = !contactBank.IsshortnameNull() && !string.IsNullOrEmpty(contactBank.shortname) ? contactBank.shortname : deptAccount.bank_fullname,
                    Полное_наименование_банка = deptAccount.Isbank_fullnameNull() ? string.Empty : deptAccount.bank_fullname,
                    Сокр_наименование_банка = contactBank.IsshortnameNull() ? string.Empty : contactBank.shortname,
                    Адрес_банка = StringUtils.GetFullAddress(contactBank.post_index,
                                                            contactBank.region1,
                                                            contactBank.city,
                                                             contactBank.a_address),
                    Тип_и_номер_счета = GetNumberAccount(deptAccount),
                    Остаток_на_счете = GetBalansAccount(dataBuffer, deptAccount, accountItemsFull, dataSetAccount, dataSetInternal, dateReport),
                    Дата_открытия_счета = !deptAccount.Isopen_dateNull() ?
                                            deptAccount.open_date.ToShortDateString() :
                                            string.Empty,
                    Дата_закрытия_блокировки_счета = dateClose,
                    Информация_о_закрытии = GetInfopClose(deptAccount, dateReport),
                    Признак_основного_счёта = deptAccount.is_active,
                };

                string Действия_по_счету = string.Empty;
                string Результат_действий = string.Empty;
                GetActionOnAccount(deptAccount, ref Действия_по_счету, ref Результат_действий, dateReport);

                bankAccount.Действия_по_счету = Действия_по_счету;
                bankAccount.Результат_действий = Результат_действий;

                accounts.Add(bankAccount);
            }

            return accounts.ToArray().OrderByDescending(x => x.Признак_основного_счёта)
                                     .ThenBy(x => x.Наименование_банка)
                                     .ToArray();
        }

        /// <summary>
        /// Period mode works like plain mode, but balances are computed as of the period end
        /// instead of the report date. Each account also gets the period text, its bounds and the
        /// confirmed income received within the period.
        /// </summary>
        private static Счет[] GetAccountsBalance(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            var dataSet = DeptorAccountBO.GetByDeptorId(manProcRow.deptor_id);
            var accounts = new List<Счет>();
            if (dataSet.DeptorAccount.Count == 0)
            {
                return accounts.ToArray();
            }

            var dataSetAccount = AccountBO.GetAll(manProcRow.manproc_id);
            var dataSetInternal = AccountTransactionBO.GetAll(manProcRow.manproc_id, Guid.Empty, true);

            var personalPropertySystem = new PersonalPropertyController(DB.g_Connection);
            var personalProperties = personalPropertySystem.GetPersonalPropertyListByGroup(
                                        manProcRow.manproc_id, PersonalPropertyGroupsHelper.ACCOUNTS_GROUP);
            var accountItemsFull = new List<AccountItem>();

            // Income rows are receipts, plus transfers with a positive amount, that have confirmed
            // income, fall within the period inclusive and are tied to a debtor account. They are
            // grouped by that account id so GetSumIncome can sum them directly. Example: a
            // confirmed receipt of 500 and a transfer of -200 on one account give an income of
            // 500.
            var dataAccountingAll = dataSetInternal.AccountingAll.Where(x =>
                              (x.transaction_type == PaymentReceiptTransactionType || (x.transaction_type == TransferTransactionType && x.amount > decimal.Zero)) &&
                              x.income_is_confirmed &&
                              x.transaction_date >= manProcRow.accounts_report_au_period_start &&
                              x.transaction_date <= manProcRow.accounts_report_au_period_end &&
                              !x.Isdeptor_account_idNull()).
                            GroupBy(y => y.deptor_account_id).
                            ToDictionary(key => key.Key, value => value.ToArray());

            foreach (var item in personalProperties)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(item.ItemInfo);

                if (accountItem.AccountItemSubGroup == (int)AccountItem.CashSubGroup.CashInaccount &&
                    accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItemsFull.Add(accountItem);
                }
            }

            foreach (var deptAccount in dataSet.DeptorAccount.Where(x => x.Isopen_dateNull() ||
                        dateReport == null || x.open_date <= dateReport))
            {
                var contactBank = ContactBO.GetById(deptAccount.account_contact_id).Contact[0];

                var dateClose = string.Empty;
                if (!deptAccount.is_blocked && !deptAccount.is_close)
                {
                    dateClose = "-";
                }
                else
                {
                    if (!deptAccount.Isclose_dateNull())
                    {
                        dateClose = deptAccount.close_date.ToShortDateString();
                    }

                    if (!deptAccount.Isblocked_dateNull())
                    {
                        dateClose = deptAccount.blocked_date.ToShortDateString();
                    }
                }

                // The balance uses the period end as its cutoff, while closing information and
                // actions still use dateReport, so the two can describe different dates.
                var bankAccount = new Счет()
                {
                    Наименование_банка = !contactBank.IsshortnameNull() && !string.IsNullOrEmpty(contactBank.shortname) ? contactBank.shortname : deptAccount.bank_fullname,
                    Полное_наименование_банка = deptAccount.Isbank_fullnameNull() ? string.Empty : deptAccount.bank_fullname,
                    Сокр_наименование_банка = contactBank.IsshortnameNull() ? string.Empty : contactBank.shortname,
                    Адрес_банка = StringUtils.GetFullAddress(contactBank.post_index,
                                                            contactBank.region1,
                                                            contactBank.city,
                                                             contactBank.a_address),
                    Тип_и_номер_счета = GetNumberAccount(deptAccount),
                    Остаток_на_счете = GetBalansAccount(manProcRow.manproc_id, deptAccount, accountItemsFull, dataSetAccount, dataSetInternal, manProcRow.accounts_report_au_period_end),
                    Дата_открытия_счета = !deptAccount.Isopen_dateNull() ?
                                            deptAccount.open_date.ToShortDateString() :
                                            string.Empty,
                    Дата_закрытия_блокировки_счета = dateClose,
                    Информация_о_закрытии = GetInfopClose(deptAccount, dateReport),
                    Отчётный_период = GetPeriodDate(manProcRow.accounts_report_au_period_start, manProcRow.accounts_report_au_period_end),
                    Отчётный_период_дата_начало = manProcRow.accounts_report_au_period_start,
                    Отчётный_период_дата_конец = manProcRow.accounts_report_au_period_end,
                    Сумма_доходов = GetSumIncome(manProcRow.manproc_id, deptAccount.deptor_account_id, dataAccountingAll),
                    Признак_основного_счёта = deptAccount.is_active
                };

                string Действия_по_счету = string.Empty;
                string Результат_действий = string.Empty;
                GetActionOnAccount(deptAccount, ref Действия_по_счету, ref Результат_действий, dateReport);

                bankAccount.Действия_по_счету = Действия_по_счету;
                bankAccount.Результат_действий = Результат_действий;

                accounts.Add(bankAccount);
            }

            return accounts.ToArray().OrderByDescending(x => x.Признак_основного_счёта)
                                     .ThenBy(x => x.Наименование_банка)
                                     .ToArray();
        }

        /// <summary>
        /// Buffer version of period mode, reading the period bounds from the buffer's procedure row
        /// and its data from the buffer's datasets.
        /// </summary>
        private static Счет[] GetAccountsBalance(
            ManagerReportPreviewDataBuffer dataBuffer, DateTime? dateReport = null)
        {
            var dataSet = dataBuffer.DebtorAccountDS;
            var accounts = new List<Счет>();
            if (dataSet.DeptorAccount.Count == 0)
            {
                return accounts.ToArray();
            }

            var dataSetAccount = dataBuffer.AccountDS;
            var dataSetInternal = dataBuffer.InternalDS;

            var personalProperties =
                                dataBuffer.GetPersonalPropertyItemsByGroupId(
                                        PersonalPropertyGroupsHelper.ACCOUNTS_GROUP);

            var accountItemsFull = new List<AccountItem>();

            // Same income filter as the row-based period mode: confirmed receipts and positive
            // transfers within the period, grouped by debtor account.
            var dataAccountingAll = dataSetInternal.AccountingAll.Where(x =>
                              (x.transaction_type == PaymentReceiptTransactionType || (x.transaction_type == TransferTransactionType && x.amount > decimal.Zero)) &&
                              x.income_is_confirmed &&
                              x.transaction_date >= dataBuffer.ManagerProcedureRow.accounts_report_au_period_start &&
                              x.transaction_date <= dataBuffer.ManagerProcedureRow.accounts_report_au_period_end &&
                              !x.Isdeptor_account_idNull()).
                            GroupBy(y => y.deptor_account_id).
                            ToDictionary(key => key.Key, value => value.ToArray());

            foreach (var item in personalProperties)
            {
                var accountItem = AccountItem.GetAccountItemFromJson(item.ItemInfo);

                if (accountItem.AccountItemSubGroup == (int)AccountItem.CashSubGroup.CashInaccount &&
                    accountItem.DebtorAccountId != Guid.Empty)
                {
                    accountItemsFull.Add(accountItem);
                }
            }

            foreach (var deptAccount in dataSet.DeptorAccount.Where(x => x.Isopen_dateNull() ||
                        dateReport == null || x.open_date <= dateReport))
            {
                var contactBank = dataBuffer.ContactDsGetById(deptAccount.account_contact_id);

                var dateClose = string.Empty;
                if (!deptAccount.is_blocked && !deptAccount.is_close)
                {
                    dateClose = "-";
                }
                else
                {
                    if (!deptAccount.Isclose_dateNull())
                    {
                        dateClose = deptAccount.close_date.ToShortDateString();
                    }

                    if (!deptAccount.Isblocked_dateNull())
                    {
                        dateClose = deptAccount.blocked_date.ToShortDateString();
                    }
                }

                var bankAccount = new Счет()
                {
                    Наименование_банка = !contactBank.IsshortnameNull() && !string.IsNullOrEmpty(contactBank.shortname) ? contactBank.shortname : deptAccount.bank_fullname,
                    Полное_наименование_банка = deptAccount.Isbank_fullnameNull() ? string.Empty : deptAccount.bank_fullname,
                    Сокр_наименование_банка = contactBank.IsshortnameNull() ? string.Empty : contactBank.shortname,
                    Адрес_банка = StringUtils.GetFullAddress(contactBank.post_index,
                                                             contactBank.region1,
                                                             contactBank.city,
                                                             contactBank.a_address),
                    Тип_и_номер_счета = GetNumberAccount(deptAccount),
                    Остаток_на_счете = GetBalansAccount(dataBuffer, deptAccount, accountItemsFull, dataSetAccount, dataSetInternal, dataBuffer.ManagerProcedureRow.accounts_report_au_period_end),
                    Дата_открытия_счета = !deptAccount.Isopen_dateNull() ?
                                            deptAccount.open_date.ToShortDateString() :
                                            string.Empty,
                    Дата_закрытия_блокировки_счета = dateClose,
                    Информация_о_закрытии = GetInfopClose(deptAccount, dateReport),
                    Отчётный_период = GetPeriodDate(
                        dataBuffer.ManagerProcedureRow.accounts_report_au_period_start,
                        dataBuffer.ManagerProcedureRow.accounts_report_au_period_end),
                    Отчётный_период_дата_начало = dataBuffer.ManagerProcedureRow.accounts_report_au_period_start,
                    Отчётный_период_дата_конец = dataBuffer.ManagerProcedureRow.accounts_report_au_period_end,
                    Сумма_доходов = GetSumIncome(dataBuffer, deptAccount.deptor_account_id, dataAccountingAll),
                    Признак_основного_счёта = deptAccount.is_active
                };

                string Действия_по_счету = string.Empty;
                string Результат_действий = string.Empty;
                GetActionOnAccount(deptAccount, ref Действия_по_счету, ref Результат_действий, dateReport);

                bankAccount.Действия_по_счету = Действия_по_счету;
                bankAccount.Результат_действий = Результат_действий;

                accounts.Add(bankAccount);
            }

            return accounts.ToArray().OrderByDescending(x => x.Признак_основного_счёта)
                                     .ThenBy(x => x.Наименование_банка)
                                     .ToArray();
        }

        /// <summary>
        /// Builds the account type and number text: the account form, followed by " счет" unless
        /// the form already ends with счет or счёт, then "№" and the number, then a purpose suffix
        /// for known account types. Example: form "Расчетный", number "123" and type Main give
        /// "Расчетный счет №123 (основной счет должника)".
        /// </summary>
        private static string GetNumberAccount(DeptorAccountDS.DeptorAccountRow dataAccount)
        {
            var accountType = new StringBuilder();

            if (!string.IsNullOrEmpty(dataAccount.account_form) &&
                !dataAccount.account_form.EndsWith("счет") &&
                !dataAccount.account_form.EndsWith("счёт"))
            {
                accountType.AppendFormat("{0} счет ", dataAccount.account_form);
            }
            else
            {
                accountType.AppendFormat("{0} ", dataAccount.account_form);
            }

            accountType.AppendFormat("№{0}", dataAccount.account);

            // account_type is converted through its string form; a numeric string parses to the
            // matching enum value, and types with no case below add no suffix.
            Enum.TryParse(dataAccount.account_type.ToString(),
               out AccountTypeEnum accType);

            switch (accType)
            {
                case AccountTypeEnum.Main:
                    accountType.Append(" (основной счет должника)");
                    break;
                case AccountTypeEnum.Earnest:
                    accountType.Append(" (счет для получения задатков)");
                    break;
                case AccountTypeEnum.Pledge:
                    accountType.Append(" (счет для получения средств от продажи залогового имущества)");
                    break;
                case AccountTypeEnum.ConfiscatedBuilding:
                    accountType.Append(" (счет для распределения выручки от реализации единственного жилья)");
                    break;
            }

            return accountType.ToString();
        }

        /// <summary>
        /// Computes the balance text for one debtor account as of balanceDate. It starts from the
        /// starting balance and adds confirmed ledger rows of the internal account matched by type
        /// name. When that gives zero with fewer than two ledger rows, it falls back to
        /// personal-property balances and then to cash asset items.
        /// </summary>
        private static string GetBalansAccount(
            Guid managerProcedureId,
            DeptorAccountDS.DeptorAccountRow dataAccount,
            List<AccountItem> accountItemsFull,
            AccountDS dataSetAccount, InternalDS dataSetInternal,
            DateTime? balanceDate = null)
        {
            int divider = 1;

            string formatString = "{0:0.00}";

            // The procedure id is looked up on every call to decide whether the physical-person
            // thousands setting or the general thousands setting applies.
            Guid procedureId =
                ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure[0].procedure_id;

            // Example: with thousands on, a balance of 12345.6 prints as 12.346 with three
            // decimals; otherwise it prints as 12345.60. The decimal separator follows the current
            // culture.
            if (DBCommon.ProcedureForPhysical(procedureId) && OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical ||
                !DBCommon.ProcedureForPhysical(procedureId) && OBVEVO.Common.Settings.Instance.AIsUnitThousand)
            {
                divider = 1000;
                formatString = "{0:0.000}";
            }

            double balance = dataAccount.Isstarting_balanceNull() ? 0 : dataAccount.starting_balance;
            string accTypeName = string.Empty;

            // Debtor accounts map to an internal ledger account by name: type Main or the
            // is_active flag gives "Основной", Earnest gives "Задатки" and Pledge gives
            // "Залоговый". Any other type leaves the name empty. All debtor accounts that map to
            // the same name sum the same ledger rows, except pledge rows, which are filtered per
            // debtor account below.
            if ((!dataAccount.Isaccount_typeNull() && dataAccount.account_type == (int)AccountTypeEnum.Main) ||
                dataAccount.is_active)
            {
                accTypeName = "Основной";
            }
            else if (!dataAccount.Isaccount_typeNull() && dataAccount.account_type == (int)AccountTypeEnum.Earnest)
            {
                accTypeName = "Задатки";
            }
            else if (!dataAccount.Isaccount_typeNull() && dataAccount.account_type == (int)AccountTypeEnum.Pledge)
            {
                accTypeName = "Залоговый";
            }

            var dataAccountingAll = new List<InternalDS.AccountingAllRow>();

            var dataSetAccountCurrent = dataSetAccount.Account.FirstOrDefault(
                                                     x => x.account_name == accTypeName);

            if (dataSetAccountCurrent != null)
            {
                // Rows are taken only when balanceDate is given and the transaction date is on or
                // before it. With a null balanceDate no ledger row is used, and the fallbacks
                // decide the balance.
                dataAccountingAll = dataSetInternal.AccountingAll.Where(
                                                             x => x.account_id == dataSetAccountCurrent.account_id &&
                                                                  (balanceDate != null && x.transaction_date <= balanceDate)).
                                               ToList();

                foreach (var rowDataAccountingAll in dataAccountingAll)
                {
                    // Withdrawals and transfers need outcome confirmation, and receipts need
                    // income confirmation; rows of other types are not checked.
                    if (rowDataAccountingAll.transaction_type == WithdrawalTransactionType &&
                         !rowDataAccountingAll.outcome_is_confirmed)
                    {
                        continue;
                    }

                    if (rowDataAccountingAll.transaction_type == PaymentReceiptTransactionType &&
                        !rowDataAccountingAll.income_is_confirmed)
                    {
                        continue;
                    }

                    if (rowDataAccountingAll.transaction_type == TransferTransactionType &&
                        !rowDataAccountingAll.outcome_is_confirmed)
                    {
                        continue;
                    }

                    // For a pledge account, rows tagged with another debtor account are skipped;
                    // rows with no debtor account tag still count.
                    if (!dataAccount.Isaccount_typeNull() &&
                        dataAccount.account_type == (int)AccountTypeEnum.Pledge &&
                        !rowDataAccountingAll.Isdeptor_account_idNull() &&
                        dataAccount.deptor_account_id != rowDataAccountingAll.deptor_account_id)
                    {
                        continue;
                    }

                    // The stored amount is added as it is, so its sign decides whether the row
                    // raises or lowers the balance.
                    balance += (double)rowDataAccountingAll.amount;
                }
            }

            // The count is taken before the confirmation filters, so skipped rows still count
            // toward the two-row limit. Example: a zero starting balance and no matching ledger
            // rows lead to summing this account's personal-property Balance strings, and then cash
            // asset items if the total is still zero.
            if (balance == 0 && dataAccountingAll.Count < 2)
            {  
                    balance = accountItemsFull.Where(x => x.DebtorAccountId == dataAccount.deptor_account_id).
                                            Sum(x => double.Parse(x.Balance.Replace(".", ",")));
                
                if (balance == 0)
                {
                    balance = ItemListBO.GetCashAssetsByAccountId(managerProcedureId, dataAccount.deptor_account_id).ItemList.
                                Sum(x => x.item_sum);
                }
            }
            

            return string.Format(formatString, balance / divider);
        }

        /// <summary>
        /// Buffer version of the balance calculation. The physical-person flag comes from the
        /// buffer instead of a procedure lookup, and the cash asset fallback reads the buffer; the
        /// other rules are the same.
        /// </summary>
        private static string GetBalansAccount(            
            ManagerReportPreviewDataBuffer dataBuffer,
            DeptorAccountDS.DeptorAccountRow dataAccount,
            List<AccountItem> accountItemsFull,
            AccountDS dataSetAccount, InternalDS dataSetInternal,
            DateTime? balanceDate = null)
        {
            int divider = 1;

            string formatString = "{0:0.00}";
            
            if (dataBuffer.IsPhysical && OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical ||
                !dataBuffer.IsPhysical && OBVEVO.Common.Settings.Instance.AIsUnitThousand)
            {
                divider = 1000;
                formatString = "{0:0.000}";
            }

            double balance = dataAccount.Isstarting_balanceNull() ? 0 : dataAccount.starting_balance;
            string accTypeName = string.Empty;

            if ((!dataAccount.Isaccount_typeNull() && dataAccount.account_type == (int)AccountTypeEnum.Main) ||
                dataAccount.is_active)
            {
                accTypeName = "Основной";
            }
            else if (!dataAccount.Isaccount_typeNull() && dataAccount.account_type == (int)AccountTypeEnum.Earnest)
            {
                accTypeName = "Задатки";
            }
            else if (!dataAccount.Isaccount_typeNull() && dataAccount.account_type == (int)AccountTypeEnum.Pledge)
            {
                accTypeName = "Залоговый";
            }

            var dataAccountingAll = new List<InternalDS.AccountingAllRow>();

            var dataSetAccountCurrent = dataSetAccount.Account.FirstOrDefault(
                                                     x => x.account_name == accTypeName);

            if (dataSetAccountCurrent != null)
            {
                dataAccountingAll = dataSetInternal.AccountingAll.Where(
                                                             x => x.account_id == dataSetAccountCurrent.account_id &&
                                                                  (balanceDate != null && x.transaction_date <= balanceDate)).
                                               ToList();

                foreach (var rowDataAccountingAll in dataAccountingAll)
                {
                    if (rowDataAccountingAll.transaction_type == WithdrawalTransactionType &&
                         !rowDataAccountingAll.outcome_is_confirmed)
                    {
                        continue;
                    }

                    if (rowDataAccountingAll.transaction_type == PaymentReceiptTransactionType &&
                        !rowDataAccountingAll.income_is_confirmed)
                    {
                        continue;
                    }

                    if (rowDataAccountingAll.transaction_type == TransferTransactionType &&
                        !rowDataAccountingAll.outcome_is_confirmed)
                    {
                        continue;
                    }

                    if (!dataAccount.Isaccount_typeNull() &&
                        dataAccount.account_type == (int)AccountTypeEnum.Pledge &&
                        !rowDataAccountingAll.Isdeptor_account_idNull() &&
                        dataAccount.deptor_account_id != rowDataAccountingAll.deptor_account_id)
                    {
                        continue;
                    }

                    balance += (double)rowDataAccountingAll.amount;
                }
            }

            if (balance == 0 && dataAccountingAll.Count < 2)
            {
                balance = accountItemsFull.Where(x => x.DebtorAccountId == dataAccount.deptor_account_id).
                                            Sum(x => double.Parse(x.Balance.Replace(".", ",")));

                if (balance == 0)
                {
                    balance = dataBuffer.GetCashAssetsByAccountId(dataAccount.deptor_account_id).
                                Sum(x => x.item_sum);
                }
            }


            return string.Format(formatString, balance / divider);
        }

        /// <summary>
        /// Period text "с &lt;start&gt; по &lt;end&gt;", using short date strings of the current
        /// culture.
        /// </summary>
        private static string GetPeriodDate(DateTime dateStart, DateTime dateEnd)
        {
            return $"с {dateStart.ToShortDateString()} по {dateEnd.ToShortDateString()}";
        }

        /// <summary>
        /// Sums the prefiltered income rows of one debtor account and formats the total with the
        /// same unit rules as the balance. An account with no income rows gives zero in that
        /// format, with two or three decimals.
        /// </summary>
        private static string GetSumIncome(Guid managerProcedureId, Guid deptorAccountId,
                                           Dictionary<Guid, InternalDS.AccountingAllRow[]> dataAccountingAll)
        {
            int divider = 1;

            string formatString = "{0:0.00}";

            Guid procedureId =
                ManagerProcedureBO.GetByManProcId(managerProcedureId).ManagerProcedure[0].procedure_id;

            if (DBCommon.ProcedureForPhysical(procedureId) && OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical ||
                !DBCommon.ProcedureForPhysical(procedureId) && OBVEVO.Common.Settings.Instance.AIsUnitThousand)
            {
                divider = 1000;
                formatString = "{0:0.000}";
            }

            if (!dataAccountingAll.ContainsKey(deptorAccountId))
            {
                return string.Format(formatString, 0);
            }

            // The sum is kept in decimal, unlike the balance, which is accumulated as double.
            decimal sumIncome = 0;

            foreach (var rowDataAccountingAll in dataAccountingAll[deptorAccountId])
            {
                sumIncome += rowDataAccountingAll.amount;
            }

            return string.Format(formatString, sumIncome / divider);
        }

        /// <summary>
        /// Buffer version of the income sum, taking the physical-person flag from the buffer
        /// instead of looking up the procedure.
        /// </summary>
        private static string GetSumIncome(            
            ManagerReportPreviewDataBuffer dataBuffer, 
            Guid deptorAccountId, Dictionary<Guid, InternalDS.AccountingAllRow[]> dataAccountingAll)
        {
            int divider = 1;

            string formatString = "{0:0.00}";
            
            if (dataBuffer.IsPhysical && OBVEVO.Common.Settings.Instance.AIsUnitThousandPhysical ||
                !dataBuffer.IsPhysical && OBVEVO.Common.Settings.Instance.AIsUnitThousand)
            {
                divider = 1000;
                formatString = "{0:0.000}";
            }

            if (!dataAccountingAll.ContainsKey(deptorAccountId))
            {
                return string.Format(formatString, 0);
            }

            decimal sumIncome = 0;

            foreach (var rowDataAccountingAll in dataAccountingAll[deptorAccountId])
            {
                sumIncome += rowDataAccountingAll.amount;
            }

            return string.Format(formatString, sumIncome / divider);
        }

        /// <summary>
        /// Fills the action text and the result text for one account. The action depends on the
        /// account type and the closed and blocked flags. The result is first set by type, then
        /// replaced by a closing or blocking that happened by the report date.
        /// </summary>
        private static void GetActionOnAccount(DeptorAccountDS.DeptorAccountRow dataAccount,
                                               ref string actionAccount,
                                               ref string accountClosing,
                                               DateTime? dateReport = null)
        {
            actionAccount = string.Empty;
            accountClosing = string.Empty;

            // Accounts with no type or an Undefined type get a request to block or close the
            // account and move its balance to the main account; the blocked flag alone chooses
            // which.
            if (dataAccount.Isaccount_typeNull() || dataAccount.account_type == (int)AccountTypeEnum.Undefined)
            {
                if (dataAccount.is_blocked)
                {
                    actionAccount = "Направлено уведомление-запрос о необходимости заблокировать счет и перенести остаток на Основной счет";
                }
                else
                {
                    actionAccount = "Направлено уведомление-запрос о необходимости закрыть счет и перенести остаток на Основной счет";
                }
            }
            else
            {
                // Types not listed below leave both texts empty at this stage.
                switch ((AccountTypeEnum)dataAccount.account_type)
                {
                    case AccountTypeEnum.Main:
                        actionAccount = "Направлено уведомление-запрос, информирующее, что счет выбран Основным.";
                        // The main-account result is set only while the account is neither blocked
                        // nor closed.
                        if (!dataAccount.is_blocked && !dataAccount.is_close)
                        {
                            accountClosing = "Счет выбран для использования в качестве Основного";
                        }
                        break;
                    case AccountTypeEnum.Earnest:
                        // For earnest and pledge accounts, closing takes priority over blocking.
                        // Only an open, unblocked account gets the "opened" texts.
                        if (dataAccount.is_close)
                        {
                            actionAccount = "Направлено уведомление-запрос о необходимости закрыть счет";
                        }
                        else if (dataAccount.is_blocked)
                        {
                            actionAccount = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        }
                        else
                        {
                            actionAccount = "Открыт счет Для задатков";
                            accountClosing = "Специальный счет, открытый для получения Задатков";
                        }
                        break;
                    case AccountTypeEnum.Pledge:
                        if (dataAccount.is_close)
                        {
                            actionAccount = "Направлено уведомление-запрос о необходимости закрыть счет";
                        }
                        else if (dataAccount.is_blocked)
                        {
                            actionAccount = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        }
                        else
                        {
                            actionAccount = "Открыт Залоговый счет ";
                            accountClosing = "Специальный счет для получения средств от продажи залогового имущества";
                        }
                        break;
                }
            }

            // Closing is applied before blocking, so for an account that is both, the blocking
            // text replaces the closing text unless an early return stops the method first.
            if (dataAccount.is_close)
            {
                if (dataAccount.Isclose_dateNull())
                {
                    accountClosing = "Счет закрыт";
                }
                else
                {
                    // A close date after the report date ends the method here and skips the
                    // blocking check as well, so the type-based texts stay. Example: an earnest
                    // account closed after the report date keeps the close request as its action
                    // and an empty result.
                    if (dateReport != null && dataAccount.close_date > dateReport.Value)
                    {
                        return;
                    }
                    accountClosing = "Счет закрыт " + dataAccount.close_date.ToShortDateString();
                }
            }

            if (dataAccount.is_blocked)
            {
                // Blocking after the report date also leaves the earlier texts in place. Otherwise
                // the result becomes "Счет заблокирован", followed by the date when one is stored.
                if (!dataAccount.Isblocked_dateNull() && dateReport != null &&
                        dataAccount.blocked_date > dateReport.Value)
                {
                    return;
                }
                accountClosing = "Счет заблокирован";
                if (!dataAccount.Isblocked_dateNull())
                {
                    accountClosing += " " + dataAccount.blocked_date.ToShortDateString();
                }
            }
        }

        /// <summary>
        /// Returns the closing note if the account was closed by the report date, or if no date
        /// limits it. Otherwise it returns the blocking note under the same rule, or else an empty
        /// string. Dates are appended only when stored and later than DateTime.MinValue.
        /// </summary>
        private static string GetInfopClose(DeptorAccountDS.DeptorAccountRow dataAccount,
                                            DateTime? dateReport = null)
        {
            if (dataAccount.is_close)
            {
                if (dateReport == null ||
                    dataAccount.Isclose_dateNull() ||
                    dataAccount.close_date <= dateReport.Value)
                {
                    var messageClose = "Счет закрыт.";
                    if (!dataAccount.Isclose_dateNull() &&
                        dataAccount.close_date > DateTime.MinValue)
                    {
                        messageClose += $" Дата закрытия: {dataAccount.close_date.ToShortDateString()} г.";
                    }
                    return messageClose;
                }
            }

            // For a closed account this is reached only when the closing lies after the report
            // date. A later close therefore does not hide an earlier block: an account blocked
            // before the report date and closed after it gets the blocking note.
            if (dataAccount.is_blocked)
            {
                if (dateReport == null ||
                    dataAccount.Isblocked_dateNull() ||
                    dataAccount.blocked_date <= dateReport.Value)
                {
                    var messageClose = "Счет заблокирован.";
                    if (!dataAccount.Isblocked_dateNull() &&
                        dataAccount.blocked_date > DateTime.MinValue)
                    {
                        messageClose += $" Дата блокировки: {dataAccount.blocked_date.ToShortDateString()} г.";
                    }
                    return messageClose;
                }
            }

            return string.Empty;
        }
    }
}
