/*
 * Builds the list of expense groups for a procedure's cost report from the rows that
 * CostsProvider.Load returns for the given id. Each overload makes two passes over the same rows.
 * The first pass creates one empty group for each distinct GroupName among type-2 rows that have a
 * ProcessId. The second pass fills those groups and adds a separate "Не выбран" group for each
 * type-2 row without one. Recipient names and INNs come from AccountsProvider, and amounts are
 * written as invariant-culture strings. The one-argument overload follows the same steps but keeps
 * only rows flagged UseInCalculations.
 */
using Entities;
using Model;
using Model.Procedures;
using Providers;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Класс для выгрузки для тега (Расходы_процедуры) - с учетом проставленного признака "Учитывать при расчетах"
    /// </summary>
    public class GetCosts
    {

        /// <summary>
        /// Данные которые нужно сформировать
        /// "Группа_расходов":{
        ///                       "Вид":"Вознаграждение LORDATEC",
        ///                       "Расходы_группы":[
        ///                       {
        ///                           "Получатель":{
        ///                           "Наименование":"ФИО получателя",
        ///                          "ИНН":"000000000000"
        ///                           },
        ///                           "Цель":"Окончательный отчет финансового управляющего о результатах своей деятельности за период",
        ///                          "Номер":"11",
        ///                           "Сумма":"21128.53"
        ///                       },
        ///                       {
        ///                          "Получатель":{
        ///                           "Наименование":"ФИО получателя",
        ///                           "ИНН":"000000000000"
        ///                           },
        ///                           "Цель":"Промежуточный отчет финансового управляющего о результатах своей деятельности за период",
        ///                           "Номер":"15",
        ///                           "Сумма":"44030.00"
        ///                       } ]}
        /// </summary>
        public List<Группа_расходов> GetCostsInfo(Guid manprocId, ProcedureInfo procedureInfo)
        {
            // The named groups all come first, in order of each GroupName's first appearance, and
            // the "Не выбран" groups follow in the order their rows are met in the second pass.
            List<Группа_расходов> costGroupInfo = new List<Группа_расходов>();

            // The rows are loaded once and both passes reuse them, so the grouping and the filling
            // see the same set of rows.
            CostsData costs_getter = CostsProvider.Load(manprocId, Guid.Empty, true);

            // Holds the names already turned into groups, so each GroupName yields exactly one
            // named group.
            List<string> groups = new List<string>();

            foreach (var cost in costs_getter.Costs)
            {
                // Only type-2 rows with a ProcessId create named groups. Rows of any other type
                // are ignored by both passes.
                if (cost.Type == 2 && !cost.IsProcessIdNull() && !groups.Contains(cost.GroupName)) //Проверка что это не процесс и что это пока расход (не выбыл еще из расходов, а уже стал долгом)
                {
                    groups.Add(cost.GroupName);
                    // The expense array starts out null. The row that created this group also
                    // matches it in the second pass, so every named group has a non-null array by
                    // the time the list is returned.
                    Группа_расходов group = new Группа_расходов { Вид = cost.GroupName, Расходы_группы = null };
                    costGroupInfo.Add(group);
                }
            }

            // In this pass each type-2 row takes exactly one of the two branches below, depending
            // on whether its ProcessId is set.
            foreach (var cost in costs_getter.Costs) {
                if (cost.Type == 2 && !cost.IsProcessIdNull()) {
                    // A row goes into every group whose Вид equals its GroupName by exact string
                    // comparison. The scan covers the whole result list, including any "Не выбран"
                    // groups appended earlier in this loop.
                    foreach (var group in costGroupInfo) {
                        if (cost.GroupName == group.Вид) {
                            // The account is loaded only when RecipientId is set. Without it,
                            // Получатель is still created, but with a null name and INN.
                            var account = !cost.IsRecipientIdNull() ? AccountsProvider.Load(cost.RecipientId, AccountOptions.Mode.Full) : null;
                            string nameOrg = null;
                            string recInn = null;
                            if (account != null) {
                                // The name and INN come only from the first requisite entry of the
                                // account.
                                var requisite = account.Requisites[0];
                                // A null part adds nothing to the concatenation. For example, Name
                                // "A", FirstName "B" and a null MiddleName give "A B". A null Name
                                // with FirstName "B" gives " B".
                                nameOrg = requisite.Name + (!requisite.IsFirstNameNull() ? $" {requisite.FirstName}" : null) + (!requisite.IsMiddleNameNull() ? $" {requisite.MiddleName}" : null);
                                recInn = requisite.Inn;
                            }

                            // Purpose and Number become null when the row has them null. Amount is
                            // formatted with the invariant culture so the decimal separator is
                            // always a point: 21128.53 becomes "21128.53", never "21128,53".
                            var new_cost = new Расход { Получатель = new Получатель { Наименование = nameOrg, ИНН = recInn }, 
                                                        Цель = !cost.IsPurposeNull() ? cost.Purpose : null, 
                                                        Номер = !cost.IsNumberNull() ? cost.Number : null, 
                                                        Сумма = Convert.ToString(cost.Amount, CultureInfo.InvariantCulture) };

                            if(group.Расходы_группы != null) {
                                // An array cannot grow, so each append copies the existing items
                                // into a new array one element longer.
                                group.Расходы_группы = group.Расходы_группы.Concat(new Расход[] { new_cost }).ToArray();
                            } else {
                                group.Расходы_группы = new Расход[] { new_cost };
                            }
                        }
                    }
                }

                // Rows without a ProcessId are never merged. Each one produces its own single-item
                // group named "Не выбран", so three such rows give three groups with the same Вид.
                if(cost.Type == 2 && cost.IsProcessIdNull()) //Процесс в расходах 
                {
                    var account = !cost.IsRecipientIdNull() ? AccountsProvider.Load(cost.RecipientId, AccountOptions.Mode.Full) : null;
                    string nameOrg = null;
                    string recInn = null;
                    if (account != null) {
                        var requisite = account.Requisites[0];
                        nameOrg = requisite.Name + (!requisite.IsFirstNameNull() ? $" {requisite.FirstName}" : null) + (!requisite.IsMiddleNameNull() ? $" {requisite.MiddleName}" : null);
                        recInn = requisite.Inn;
                    }

                    var new_cost = new Расход { Получатель = new Получатель { Наименование = nameOrg,
                                                                              ИНН = recInn },
                                                Цель = !cost.IsPurposeNull() ? cost.Purpose : null,
                                                Номер = !cost.IsNumberNull() ? cost.Number : null,
                                                Сумма = Convert.ToString(cost.Amount, CultureInfo.InvariantCulture) };
                    var new_group = new Группа_расходов { Вид = "Не выбран", Расходы_группы = new Расход[] { new_cost } };

                    // Adding to the list here is safe for the inner group loop above, because that
                    // loop has already finished for this row.
                    costGroupInfo.Add(new_group);
                }

            }
            
            // The list is empty when the load returns no type-2 rows.
            return costGroupInfo;
        }

        /// <summary>
        /// Данные которые нужно сформировать
        /// "Группа_расходов":{
        ///                       "Вид":"Вознаграждение LORDATEC",
        ///                       "Расходы_группы":[
        ///                       {
        ///                           "Получатель":{
        ///                           "Наименование":"ФИО получателя",
        ///                          "ИНН":"000000000000"
        ///                           },
        ///                           "Цель":"Окончательный отчет финансового управляющего о результатах своей деятельности за период",
        ///                          "Номер":"11",
        ///                           "Сумма":"21128.53"
        ///                       },
        ///                       {
        ///                          "Получатель":{
        ///                           "Наименование":"ФИО получателя",
        ///                           "ИНН":"000000000000"
        ///                           },
        ///                           "Цель":"Промежуточный отчет финансового управляющего о результатах своей деятельности за период",
        ///                           "Номер":"15",
        ///                           "Сумма":"44030.00"
        ///                       } ]}
        /// </summary>
        public List<Группа_расходов> GetCostsInfo(Guid manprocId)
        {
            // This overload produces the same result shape as the two-argument one, but rows whose
            // UseInCalculations flag is false contribute nothing.
            List<Группа_расходов> costGroupInfo = new List<Группа_расходов>();

            CostsData costs_getter = CostsProvider.Load(manprocId, Guid.Empty, true);

            List<string> groups = new List<string>();

            foreach (var cost in costs_getter.Costs) {
                // Because of the UseInCalculations test, a GroupName gets a group only if at least
                // one of its qualifying rows is flagged. A name whose rows are all unflagged
                // produces no group, empty or otherwise.
                if (cost.Type == 2 && !cost.IsProcessIdNull() && !groups.Contains(cost.GroupName) && cost.UseInCalculations) //Проверка что это не процесс и что это пока расход (не выбыл еще из расходов, а уже стал долгом)
                {
                    groups.Add(cost.GroupName);
                    Группа_расходов group = new Группа_расходов { Вид = cost.GroupName, Расходы_группы = null };
                    costGroupInfo.Add(group);
                }
            }

            foreach (var cost in costs_getter.Costs)  {
                if (cost.Type == 2 && !cost.IsProcessIdNull()) {
                    foreach (var group in costGroupInfo) {
                        if (cost.GroupName == group.Вид) {
                            // The account lookup happens before the flag check below, so it runs
                            // for every matching row, flagged or not.
                            var account = !cost.IsRecipientIdNull() ? AccountsProvider.Load(cost.RecipientId, AccountOptions.Mode.Full) : null;
                            string nameOrg = null;
                            string recInn = null;
                            if (account != null) {
                                var requisite = account.Requisites[0];
                                nameOrg = requisite.Name + (!requisite.IsFirstNameNull() ? $" {requisite.FirstName}" : null) + (!requisite.IsMiddleNameNull() ? $" {requisite.MiddleName}" : null);
                                recInn = requisite.Inn;
                            }
                            // Only flagged rows are appended. Each group was created from a
                            // flagged row, so its array ends up non-null.
                            if (cost.UseInCalculations) //Учитывать при расчетах
                            {
                                var new_cost = new Расход { Получатель = new Получатель { Наименование = nameOrg, ИНН = recInn },
                                                            Цель = !cost.IsPurposeNull() ? cost.Purpose : null,
                                                            Номер = !cost.IsNumberNull() ? cost.Number : null,
                                                            Сумма = Convert.ToString(cost.Amount, CultureInfo.InvariantCulture) };

                                if (group.Расходы_группы != null)  {
                                    // As in the other overload, each append copies the array into
                                    // a new one that is one element longer.
                                    group.Расходы_группы = group.Расходы_группы.Concat(new Расход[] { new_cost }).ToArray();
                                }  else  {
                                    group.Расходы_группы = new Расход[] { new_cost };
                                }
                            }
                        }
                    }
                }

                // An unflagged row without a ProcessId adds no "Не выбран" group. In the other
                // overload, every such row gets one.
                if (cost.Type == 2 && cost.IsProcessIdNull()) //Процесс в расходах 
                {
                    var account = !cost.IsRecipientIdNull() ? AccountsProvider.Load(cost.RecipientId, AccountOptions.Mode.Full) : null;
                    string nameOrg = null;
                    string recInn = null;
                    if (account != null) {
                        var requisite = account.Requisites[0];
                        nameOrg = requisite.Name + (!requisite.IsFirstNameNull() ? $" {requisite.FirstName}" : null) + (!requisite.IsMiddleNameNull() ? $" {requisite.MiddleName}" : null);
                        recInn = requisite.Inn;
                    }
                    if (cost.UseInCalculations) {
                        var new_cost = new Расход {
                            Получатель = new Получатель {
                                Наименование = nameOrg,
                                ИНН = recInn
                            },
                            Цель = !cost.IsPurposeNull() ? cost.Purpose : null,
                            Номер = !cost.IsNumberNull() ? cost.Number : null,
                            Сумма = Convert.ToString(cost.Amount, CultureInfo.InvariantCulture)
                        };
                        // Each flagged row without a ProcessId gets its own group here, so groups
                        // with the same "Не выбран" name can repeat.
                        var new_group = new Группа_расходов { Вид = "Не выбран", Расходы_группы = new Расход[] { new_cost } };

                        costGroupInfo.Add(new_group);
                    }
                }

            }

            // The list is empty when no type-2 row is flagged for calculations.
            return costGroupInfo;
        }

    }
}
