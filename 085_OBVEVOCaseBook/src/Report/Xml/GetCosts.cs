/*
 * Turns the account transactions of one procedure into a list of expense groups for the XML
 * report. Both overloads load every transaction with AccountTransactionBO.GetAll and look only at
 * rows whose transaction_type is 2. A first pass creates one empty group per distinct category, in
 * the order first seen. A second pass builds an expense for each such row, naming the recipient
 * from a company contact found by payer name, and attaches it to the group with that category.
 * Rows with no category each get a separate group titled "Не выбран". The overload that takes only
 * the procedure id skips rows whose outcome_is_confirmed flag is false.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;

using OBVEVO.Data;
using static OBVEVO.Data.DBCommon;
using OBVEVO.Data.BO;


namespace OBVEVO.CaseBook.Report.Xml
{
   /// <summary>
   /// Has no fields, so calls share no state and can run in any order.
   /// </summary>
   public class GetCosts
    {
       /// <summary>
       /// Returns the named groups first, in first-seen category order, followed by one "Не выбран"
       /// group per uncategorized row, in row order.
       /// </summary>
       public List<Группа_расходов> GetCostsInfo(Guid manprocId, ManagerProcedureDS.ManagerProcedureRow procedureInfo)
       {
           List<Группа_расходов> listCost = new List<Группа_расходов>();
           // The same dataset feeds both passes, so the groups built in the first pass line up
           // with the rows walked in the second.
           InternalDS dict = AccountTransactionBO.GetAll(manprocId, Guid.Empty, true);
           // Holds the category strings that already have a group, so a category repeated across
           // rows yields only one group.
           List<string> listcost1 = new List<string>();

           // The first pass only creates groups; their expense arrays stay null until the second
           // pass fills them.
           foreach (InternalDS.AccountingAllRow rowAccount in dict.AccountingAll)
            {
                if (rowAccount.transaction_type == 2 && !rowAccount.IscategoryNull())
                    {
                        if (!listcost1.Contains(rowAccount.category))
                        {
                            listcost1.Add(rowAccount.category);
                            Группа_расходов group = new Группа_расходов { Вид = rowAccount.category, Расходы_группы = null };
                            listCost.Add(group);
                        }
                    }
                }
            // Categorized and uncategorized rows are handled in the same loop, so the "Не выбран"
            // groups are appended after all named groups made in the first pass.
            foreach (InternalDS.AccountingAllRow rowAccount in dict.AccountingAll)
            {
                if (rowAccount.transaction_type == 2 && !rowAccount.IscategoryNull())
                {
                    // Categories are matched by exact, case-sensitive string comparison.
                    foreach (Группа_расходов group in listCost)
                    {
                        if (rowAccount.category == group.Вид)
                        {
                            // Without a payer the lookup is skipped, and Наименование and ИНН stay
                            // null.
                            ContactDS contactDS = !rowAccount.IspayerNull() ? ContactBO.GetContactByNameByType(rowAccount.payer, ContactType.Company) : null;
                            string nameContact = null, inn = null;

                            if (contactDS != null)
                            {
                                // Reads only the first contact row, so a non-null result is
                                // expected to hold at least one row.
                                var row = contactDS.Contact[0];
                                string first = row.lastname;
                                string second = !row.IsfirstnameNull() ? " " + row.firstname : null;
                                string three = !row.IsmiddlenameNull() ? " " + row.middlename : null;
                                // Null parts concatenate as empty strings, so lastname "A",
                                // firstname "B" and no middlename give "A B".
                                nameContact = first + second + three;
                                inn = row.inn;

                            }
                            // Сумма is formatted with the invariant culture, so the decimal
                            // separator is a dot whatever the server locale, e.g. "1500.5" rather
                            // than "1500,5".
                            var cost = new Расход
                            {
                                Получатель = new Получатель
                                {
                                    Наименование = nameContact,
                                    ИНН = inn
                                },
                                Цель = !rowAccount.Is_subcategoryNull() ? rowAccount._subcategory : null,
                                Номер = !rowAccount.IsdocnumNull() ? rowAccount.docnum : null,
                                Сумма = Convert.ToString(rowAccount.amount, CultureInfo.InvariantCulture),
                                
                            };
                            // The expense array is rebuilt one element longer for every added
                            // expense, and a null array means this is the group's first expense.
                            var props1 = group.Расходы_группы;
                            if (props1 != null)
                            {
                                group.Расходы_группы = props1.Concat(new[] { cost }).ToArray();
                            }
                            else
                            {
                                group.Расходы_группы = new[] { cost };
                            }                                

                        }
                    }
                }
                // Rows without a category are never merged: two such rows give two separate "Не
                // выбран" groups, each holding one expense.
                if (rowAccount.transaction_type == 2 && rowAccount.IscategoryNull())
                {
                    ContactDS contactDS = !rowAccount.IspayerNull() ? ContactBO.GetContactByNameByType(rowAccount.payer, ContactType.Company) : null;
                    string nameContact = null, inn = null; Расход cost;

                    if (contactDS != null)
                    {
                        var row = contactDS.Contact[0];
                        string first = row.lastname;
                        string second = !row.IsfirstnameNull() ? " " + row.firstname : null;
                        string three = !row.IsmiddlenameNull() ? " " + row.middlename : null;
                        nameContact = first + second + three;
                        inn = row.inn;

                    }
                     cost = new Расход
                    {
                        Получатель = new Получатель
                        {
                            Наименование = nameContact,
                            ИНН = inn
                        },
                        Цель = !rowAccount.Is_subcategoryNull() ? rowAccount._subcategory : null,
                        Номер = !rowAccount.IsdocnumNull() ? rowAccount.docnum : null,
                        Сумма = Convert.ToString(rowAccount.amount, CultureInfo.InvariantCulture),
                    };
                    // This group is complete when added, unlike the named groups, which start
                    // empty.
                    Группа_расходов group = new Группа_расходов {Вид = "Не выбран", Расходы_группы = new[] { cost } };
                    listCost.Add(group);
                }
            }
            return listCost;
       }

       /// <summary>
       /// Same grouping as the other overload, but only rows with outcome_is_confirmed set take
       /// part, both in creating groups and in filling them.
       /// </summary>
       public List<Группа_расходов> GetCostsInfo(Guid manprocId)
       {
           List<Группа_расходов> listCost = new List<Группа_расходов>();
           InternalDS dict = AccountTransactionBO.GetAll(manprocId, Guid.Empty, true);
           List<string> listcost1 = new List<string>();

           foreach (InternalDS.AccountingAllRow rowAccount in dict.AccountingAll)
           {
               if (rowAccount.transaction_type == 2 && !rowAccount.IscategoryNull())
               {
                   // The unbraced outer if guards the inner one, so an unconfirmed row leaves its
                   // category unrecorded. A later confirmed row with the same category still
                   // creates the group, and a category whose rows are all unconfirmed gets no
                   // group at all.
                   if (!listcost1.Contains(rowAccount.category))
                       if (rowAccount.outcome_is_confirmed)
                   {
                       listcost1.Add(rowAccount.category);
                       Группа_расходов group = new Группа_расходов { Вид = rowAccount.category, Расходы_группы = null };
                       listCost.Add(group);
                   }
               }
           }
           // Every named group here has at least one confirmed row, so none is left with a null
           // array by the end of this pass.
           foreach (InternalDS.AccountingAllRow rowAccount in dict.AccountingAll)
           {
               if (rowAccount.transaction_type == 2 && !rowAccount.IscategoryNull())
               {
                   foreach (Группа_расходов group in listCost)
                   {
                       if (rowAccount.category == group.Вид)
                       {
                           ContactDS contactDS = !rowAccount.IspayerNull() ? ContactBO.GetContactByNameByType(rowAccount.payer, ContactType.Company) : null;
                           string nameContact = null, inn = null;

                           if (contactDS != null)
                           {
                               var row = contactDS.Contact[0];
                               string first = row.lastname;
                               string second = !row.IsfirstnameNull() ? " " + row.firstname : null;
                               string three = !row.IsmiddlenameNull() ? " " + row.middlename : null;
                               nameContact = first + second + three;
                               inn = row.inn;

                           }
                           // The contact lookup above runs for unconfirmed rows too; only building
                           // and attaching the expense is gated by the flag.
                           if (rowAccount.outcome_is_confirmed) { 
                           var cost = new Расход
                           {
                               Получатель = new Получатель
                               {
                                   Наименование = nameContact,
                                   ИНН = inn
                               },
                               Цель = !rowAccount.Is_subcategoryNull() ? rowAccount._subcategory : null,
                               Номер = !rowAccount.IsdocnumNull() ? rowAccount.docnum : null,
                               Сумма = Convert.ToString(rowAccount.amount, CultureInfo.InvariantCulture),

                           };
                           var props1 = group.Расходы_группы;
                           if (props1 != null)
                           {
                               group.Расходы_группы = props1.Concat(new[] {cost}).ToArray();
                           }
                           else
                           {
                               group.Расходы_группы = new[] {cost};
                           }
                            }

                       }
                   }
               }
               // Unlike the other overload, this branch creates nothing for an unconfirmed row, so
               // it adds no empty "Не выбран" group.
               if (rowAccount.transaction_type == 2 && rowAccount.IscategoryNull())
               {
                   ContactDS contactDS = !rowAccount.IspayerNull() ? ContactBO.GetContactByNameByType(rowAccount.payer, ContactType.Company) : null;
                   string nameContact = null, inn = null; 

                   if (contactDS != null)
                   {
                       var row = contactDS.Contact[0];
                       string first = row.lastname;
                       string second = !row.IsfirstnameNull() ? " " + row.firstname : null;
                       string three = !row.IsmiddlenameNull() ? " " + row.middlename : null;
                       nameContact = first + second + three;
                       inn = row.inn;

                   }
                   if (rowAccount.outcome_is_confirmed)
                   {
                       var cost = new Расход
                       {
                           Получатель = new Получатель
                           {
                               Наименование = nameContact,
                               ИНН = inn
                           },
                           Цель = !rowAccount.Is_subcategoryNull() ? rowAccount._subcategory : null,
                           Номер = !rowAccount.IsdocnumNull() ? rowAccount.docnum : null,
                           Сумма = Convert.ToString(rowAccount.amount, CultureInfo.InvariantCulture),
                       };
                       // One group per confirmed uncategorized row, holding just that row's
                       // expense.
                       Группа_расходов group = new Группа_расходов {Вид = "Не выбран", Расходы_группы = new[] {cost}};
                       listCost.Add(group);
                   }
                   }
           }
           // Returns an empty list when the procedure has no confirmed type-2 rows.
           return listCost;
       }
    }
}
