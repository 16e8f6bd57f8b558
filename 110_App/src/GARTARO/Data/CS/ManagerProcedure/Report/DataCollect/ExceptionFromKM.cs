/*
 * Lists assets and receivables excluded from the bankruptcy estate, each with the reason for its
 * exclusion. Collect first walks the procedure's item list from EntityRepository and adds every
 * non-deleted item that has an exception reason, adding details to the names of standard items
 * according to their asset group. It then walks the debtor rows loaded by the same repository and
 * adds each one with a non-empty Channel, putting the remaining debt amount in the name and
 * Channel as the reason. Items come first and debtor rows after, each in the order they were
 * loaded.
 */
using App.Data4;
using App.Data5;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using CreditorRegistry;
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    ///Список веществ, материалов или иных объектов, которые не подлежат включению в конкурсную массу должника, и пояснение причин исключения таких объектов из конкурсной массы
    /// </summary>
    class ExceptionFromKM
    {
        /// <summary>
        /// Список объектов, которые не подлежат включению в конкурсную массу должника, и пояснение причин исключения таких объектов из конкурсной массы
        /// </summary>
        /// <param name="manProcRow">Строка процедуры банкротства</param>
        /// <returns>Перечень объектов "Список веществ, материалов или иных объектов, которые не подлежат включению в конкурсную массу должника, и пояснение причин исключения таких объектов из конкурсной массы"</returns>
        public static ОбъектыИсключенныеИзКМ Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            EntityRepository personal = new EntityRepository(DbConnectionManager.Connection);

            DebtAccount _om = personal.LoadEntity(manProcRow.ManagerProcedure);
            List<ИсключенияИзКМ> exceptionList = new List<ИсключенияИзКМ>();
            foreach (DebtAccount.ItemListRow item in _om.ItemList)
            {
                // Deleted items are skipped before the reason check, so they never appear in the
                // list.
                if (item.IsDeleted())
                    continue;

                // Only items with a non-empty ExceptionReason are listed, and the reason is copied
                // as is into Исключение.
                if (item.IsDeleted() || !string.IsNullOrEmpty(item.ExceptionReason))
                {
                    // Custom items use NameCustom and get no added details.
                    if (item.IsCustom)
                    {
                        exceptionList.Add(new ИсключенияИзКМ
                        {
                            Наименование = item.NameCustom,
                            Исключение = item.ExceptionReason,
                        });
                    }
                    else
                    {
                        ИсключенияИзКМ отсутствует_в_конкурсной_массе = new ИсключенияИзКМ();
                        отсутствует_в_конкурсной_массе.Наименование = item.Name;

                        // For the transport, equipment, resources, product and other movable
                        // groups, the name gains the production year and count when those columns
                        // are set, for example "Name, год выпуска: Y, количество: 2".
                        if (item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Others) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Resources) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteProduction) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FinishedProducts) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FloatingOthers))
                        {
                            if (!item.IsProductionDateNull())
                            { отсутствует_в_конкурсной_массе.Наименование += ", год выпуска: " + item.ProductionDate.ToString(); }

                            if (!item.IsCountNull())
                            { отсутствует_в_конкурсной_массе.Наименование += ", количество: " + item.Count.ToString(); }
                        }
                        else
                        if (item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot) ||
                            item.Type == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace))
                        {
                            // For buildings, constructions, land plots and isolated premises, the
                            // details come from the RealEstateInfo JSON: cadastral number,
                            // purpose, area when it is positive, and address, each added only when
                            // present. Items in any other group keep the bare name.
                            if (!item.IsRealEstateInfoNull())
                            {
                                JavaScriptSerializer jss = new JavaScriptSerializer();
                                var jonData = jss.Deserialize<OBVEVO.Domain.ItemInfo.RealEstateInfo>(item.RealEstateInfo);

                                if (!string.IsNullOrEmpty(jonData.KadastrNumber))
                                { отсутствует_в_конкурсной_массе.Наименование += ", кадастровый номер: " + jonData.KadastrNumber.ToString(); }

                                if (!string.IsNullOrEmpty(jonData.Appointment))
                                { отсутствует_в_конкурсной_массе.Наименование += ", назначение: " + jonData.Appointment.ToString(); }

                                if (jonData.SquareObject > 0)
                                { отсутствует_в_конкурсной_массе.Наименование += ", площадь: " + jonData.SquareObject.ToString(); }

                                if (!string.IsNullOrEmpty(jonData.Address))
                                { отсутствует_в_конкурсной_массе.Наименование += ", адрес: " + jonData.Address.ToString(); }
                            }
                        }

                        // Standard items copy the same ExceptionReason as custom items, so every
                        // listed item has a reason.
                        отсутствует_в_конкурсной_массе.Исключение = item.ExceptionReason;
                        exceptionList.Add(отсутствует_в_конкурсной_массе);
                    }
                }
            }

            var debtorDebtTable = personal.LoadDetails(manProcRow.ManagerProcedure);
            foreach (DebtorsDataSet.DebtorsRow item in debtorDebtTable.Debtors)
            {
                // Rows with a null Channel are skipped, and an empty Channel adds nothing either.
                if (item.IsChannelNull())
                    continue;

                if (item.IsChannelNull() || !string.IsNullOrEmpty(item.Channel))
                {
                    ИсключенияИзКМ item1 = new ИсключенияИзКМ();
                    // The amount is Balance less Interest, Ceiling and Limit where they are set,
                    // or 0 when IsFlagged. For example, Balance 1000, Interest 100, Ceiling 200
                    // and Limit 50 give "Дебиторская задолженность в размере 650 руб., дебитор X".
                    double f = item.Balance;

                    if (item.IsFlagged)
                    {
                        f = 0;
                    }
                    else
                    {
                        if (!item.IsInterestNull())
                            f = f - item.Interest;

                        if (!item.IsCeilingNull())
                            f = f - item.Ceiling;

                        if (!item.IsLimitNull())
                            f = f - item.Limit;
                    }

                    // The amount is printed with the raw double's ToString, without the divisor or
                    // the grouped format used in the receivables section.
                    item1.Наименование =
                        "Дебиторская задолженность в размере " + f.ToString() + " руб." +
                        ", дебитор " + item.Code;

                    // Channel serves as the exclusion reason, the same text that decided whether
                    // the row is listed.
                    item1.Исключение = item.Channel;

                    exceptionList.Add(item1);
                }
            }

            // The collected items and debtor rows go into one wrapper in the order they were
            // added.
            ОбъектыИсключенныеИзКМ exceptionObjectsKM = new ОбъектыИсключенныеИзКМ();
            exceptionObjectsKM.СписокОбъектов = exceptionList;

            return exceptionObjectsKM;
        }
    }
}
