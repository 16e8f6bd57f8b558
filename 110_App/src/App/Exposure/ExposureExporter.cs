/*
 * Gathers one debtor procedure's bidding items, filters them and turns them into showcase exposure
 * objects with composed text descriptions and photo digests, and writes acceptance flags back to
 * the database. The constructor builds the procedure header. Every public method then checks that
 * the caller passes that same header object before doing anything. EnumerateDigests is the entry
 * point: when enumeration starts it loads category parents, encumbrances and the filtered object
 * list. FindExposureObject and Получить_объекты_КМ read that list, so they need a prior
 * enumeration. Oversized photos and incomplete objects are reported through two events, and
 * ApplyAccessFlags sends each item id to one of two update routines with a retry loop.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using GARTARO.Domain;
using AmaCore;
using App.Bridge;
using App.Browser;
using App.Data4;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using OBVEVO.Domain.ItemInfo;
using gartaro.datamart;
using log4net;

namespace App.Exposure
{
    /// <summary>
    /// Holds per-procedure state that is loaded lazily, so one instance serves one procedure, and
    /// caches such as ОКАТО or ПризнакиЛотов stay until the instance is dropped.
    /// </summary>
    internal class ExposureExporter : IИсточник_имущества_в_LORDATEC_для_экспозиции2
    {
        /// <summary>
        /// 20 * 1024 * 1024 = 20,971,520 bytes. A file of exactly this size is still accepted, and
        /// only strictly larger files are skipped.
        /// </summary>
        private const int maxFileSize = 20 * 1024 * 1024;//Ограничить размер передаваемых файлов 20Мб
        /// <summary>
        /// Процедура над должником
        /// </summary>
        private gartaro.datamart.Процедура_над_должником ПроцедураНадДолжником = null;
        /// <summary>
        /// Папка с фотографиями объектов
        /// </summary>
        private string PhotosThumbnailsFolder;
        /// <summary>
        /// Гуид процедуры
        /// </summary>
        private Guid ManProcId;
        /// <summary>
        /// Родительские категории имущества
        /// </summary>
        private Dictionary<Guid, Guid> Родители;

        /// <summary>
        /// Raised with the file name and its byte length for each supported picture over
        /// maxFileSize found during EnumerateDigests.
        /// </summary>
        private event Action<string, long> ОбработатьФайлБольшогоРазмера;

        /// <summary>
        /// Обременения предметов торгов по объектам КМ
        /// </summary>
        private Dictionary<Guid, string> ОбременияПредметовТоргов;

        /// <summary>
        /// Null until EnumerateDigests starts enumerating, and replaced on each new enumeration.
        /// </summary>
        private List<gartaro.datamart.ОбъектКМ_для_экспозиции> ОбъектыКМДляЭкспозиции;

        /// <summary>
        /// Loaded once, on the first ApplyAccessFlags call. Only key membership is read: ids
        /// present here go to the debtor-debt update, and all other ids go to the item-list update.
        /// </summary>
        private Dictionary<Guid, bool> ПризнакиЛотов;

        /// <summary>
        /// Region code to ОКАТО text, built on first use by ПолучитьОКАТО and kept for the life of
        /// the instance.
        /// </summary>
        private Dictionary<string, string> ОКАТО;

        private static ILog LOG = LogManager.GetLogger(typeof(ExposureExporter));

        /// <summary>
        /// Entries include the leading dot, because they are matched against Path.GetExtension
        /// output after lowercasing.
        /// </summary>
        private static readonly string[] ПоддерживаемыеФорматыИзображений =
            new string[] { ".jpg", ".jpeg", ".jfif", ".png", ".gif", ".bmp", ".tiff", ".webp", ".svg", App.Resources.StringTable.TS() };

        /// <summary>
        /// Raised for each object that passes the access and group filters but lacks a category, an
        /// ЕФРСБ classification, an ОКАТО value or a stage. Such objects are left out of the list.
        /// </summary>
        private event Action<gartaro.datamart.ОбъектКМ_для_экспозиции> ОбъектКМПустой;

        /// <summary>
        /// Sequence for placeholder names of nameless debtor debts. It starts at 1 and is never
        /// reset, so a second enumeration on the same instance continues the numbering.
        /// </summary>
        private int НомераПоПорядку = 1;

        /// <summary>
        /// Item ids whose JSON failed to parse. It keeps the error for an item to one log entry per
        /// instance, even though two methods parse the same JSON.
        /// </summary>
        private Dictionary<Guid, bool> НедостатокИнформации = new Dictionary<Guid, bool>();

        /// <summary>
        /// procInfo.DebtorInfo is dereferenced directly, so it must be present.
        /// </summary>
        public ExposureExporter(DataTransferProcedureInfo procInfo)
        {
            ПроцедураНадДолжником = CreateProcHelper(procInfo);
            PhotosThumbnailsFolder = procInfo.PhotosFolder;
            ManProcId = procInfo.ManProcID;
        }

        /// <summary>
        /// The two Add/Remove pairs are overloads told apart by delegate type: string-and-long
        /// handlers subscribe to oversized-file reports, and object handlers subscribe to
        /// incomplete-object reports.
        /// </summary>
        public void AddIncompleteItemListener(Action<string, long> handler)
        {
            ОбработатьФайлБольшогоРазмера += handler;
        }

        public void RemoveIncompleteItemListener(Action<string, long> handler)
        {
            ОбработатьФайлБольшогоРазмера -= handler;
        }

        public void AddIncompleteItemListener(Action<gartaro.datamart.ОбъектКМ_для_экспозиции> handler)
        {
            ОбъектКМПустой += handler;
        }

        public void RemoveIncompleteItemListener(Action<gartaro.datamart.ОбъектКМ_для_экспозиции> handler)
        {
            ОбъектКМПустой -= handler;
        }

        public gartaro.datamart.Процедура_над_должником GetCaption()
        {
            return ПроцедураНадДолжником;
        }

        /// <summary>
        /// Always returns a document carrying objId and fileName. Content is filled only for the
        /// held procedure, a supported extension, an existing file and a size within maxFileSize.
        /// </summary>
        public Документ_для_экспозиции_на_загрузку Подготовить_документ_для_загрузки(gartaro.datamart.Процедура_над_должником procHelper, string objId, string fileName)
        {
            gartaro.datamart.Документ_для_экспозиции_на_загрузку result = new gartaro.datamart.Документ_для_экспозиции_на_загрузку
            {
                ID_Object = objId,
                filename = fileName
            };

            if (procHelper == ПроцедураНадДолжником)
            {
                // Photos sit in one subfolder per object id, e.g. PhotosFolder\{objId}\photo.jpg,
                // the same layout EnumerateDigests scans.
                string fullFileName = Path.Combine(PhotosThumbnailsFolder, objId, fileName);
                string extension = Path.GetExtension(fileName);
                if (!string.IsNullOrEmpty(extension))
                {
                    // Lowercasing lets "PHOTO.JPG" match ".jpg".
                    extension = extension.ToLower();
                }
                // This early return skips the empty-array fill below, so content keeps the value
                // the document type gives it.
                if (!ПоддерживаемыеФорматыИзображений.Contains(extension))
                {
                    return result;
                }

                // A missing file or one over maxFileSize leaves content unset here, and the block
                // below then turns it into an empty array.
                if (System.IO.File.Exists(fullFileName) && new FileInfo(fullFileName).Length <= maxFileSize)
                {
                    result.content = System.IO.File.ReadAllBytes(fullFileName);
                }
            }
            // Reached for a different procedure, a missing file or an oversized file. In each case
            // the caller gets zero bytes instead of null.
            if (result.content == null)
            {
                result.content = new byte[0];
            }
            return result;
        }
        /// <summary>
        /// Объект КМ по идентификатору
        /// </summary>
        /// <param name="procHelper"></param>
        /// <param name="ID_Object"></param>
        /// <returns></returns>
        public gartaro.datamart.ОбъектКМ_для_экспозиции FindExposureObject(gartaro.datamart.Процедура_над_должником procHelper, string ID_Object)
        {
            // A different procedure yields null, the same result as an unknown id.
            if (ПроцедураНадДолжником != procHelper)
            {
                return null;
            }
            // Only the first match is returned if ids repeat.
            return ОбъектыКМДляЭкспозиции.FirstOrDefault(o => o.ID_Object == ID_Object);
        }

        /// <summary>
        /// Получить все ОбъектыКМ по ID_Objects
        /// </summary>
        /// <param name="procHelper"></param>
        /// <param name="ID_Objects"></param>
        /// <returns></returns>
        public List<gartaro.datamart.ОбъектКМ_для_экспозиции> Получить_объекты_КМ(gartaro.datamart.Процедура_над_должником procHelper, IList<string> ID_Objects)
        {
            // A different procedure yields an empty list, not null.
            if (ПроцедураНадДолжником != procHelper)
            {
                return new List<gartaro.datamart.ОбъектКМ_для_экспозиции>();
            }

            List<gartaro.datamart.ОбъектКМ_для_экспозиции> result = new List<gartaro.datamart.ОбъектКМ_для_экспозиции>();
            // Results keep the order of the cached list, not the order of ID_Objects. Repeated ids
            // in ID_Objects do not duplicate entries, and unknown ids are ignored.
            foreach (var item in ОбъектыКМДляЭкспозиции)
            {
                if (ID_Objects.Contains(item.ID_Object))
                {
                    result.Add(item);
                }
            }
            return result;
        }

        /// <summary>
        /// Сводки объектов КМ для витрины
        /// </summary>
        /// <param name="procHelper"></param>
        /// <returns></returns>
        public IEnumerator<ОбъектКМ_для_экспозиции_digest> EnumerateDigests(Процедура_над_должником procHelper)
        {
            // As an iterator, nothing below runs until the first MoveNext. A procedure mismatch
            // ends the sequence empty.
            if (procHelper != this.ПроцедураНадДолжником) yield break;

            // Parents and encumbrances must be loaded before ПолучитьОбъектыКМ, because its group
            // filter and the description builders read them.
            Родители = ПолучитьРодителей();
            ОбременияПредметовТоргов = OBVEVO.Data.BO.ItemListBO.GetItemsClaimList(ManProcId);

            ОбъектыКМДляЭкспозиции = ПолучитьОбъектыКМ();

            foreach (var obj in ОбъектыКМДляЭкспозиции)
            {
                var o = new ОбъектКМ_для_экспозиции_digest();
                string objId = obj.ID_Object;
                o.ID_Object = objId;
                // The object's own hash goes into the digest next to the per-file hashes.
                o.md5 = obj.md5();

                //Получить путь к файлам 
                string objPath = Path.Combine(PhotosThumbnailsFolder, objId);

                // An object with no photo folder still produces a digest, with an empty document
                // list.
                if (Directory.Exists(objPath))
                {
                    //взять все файлы
                    string[] pics = Directory.GetFiles(objPath);
                    foreach (string picPath in pics)
                    {
                        //Если файл не картинка, тогда он не передается
                        string extension = Path.GetExtension(picPath);
                        if (!string.IsNullOrEmpty(extension))
                        {
                            extension = extension.ToLower();
                        }
                        if (!ПоддерживаемыеФорматыИзображений.Contains(extension))
                        {
                            continue;
                        }
                        FileInfo file = new System.IO.FileInfo(picPath);
                        // For example, a 25 MB JPEG is reported through the event and left out of
                        // the digest, while a 5 MB one is read and hashed.
                        if (file.Length > maxFileSize)
                        {
                            // With no subscribers, oversized files are dropped silently.
                            if (ОбработатьФайлБольшогоРазмера != null)
                                ОбработатьФайлБольшогоРазмера(file.Name, file.Length);
                        }
                        else
                        {
                            Документ_к_ОбъектуКМ документ = GetDocument(picPath);
                            o.Документы.Add(документ);
                        }
                    }
                }
                // One digest is yielded per object, whether or not it has documents.
                yield return o;
            }
        }

        /// <summary>
        /// Same sequence as EnumerateDigests, with the same deferred loading.
        /// </summary>
        public IEnumerator<ОбъектКМ_для_экспозиции_digest> Читать_все_объекты_КМ(Процедура_над_должником procHelper)
        {
            return EnumerateDigests(procHelper);
        }

        /// <summary>
        /// Same as FindExposureObject, so the cached list must already be loaded.
        /// </summary>
        public gartaro.datamart.ОбъектКМ_для_экспозиции Получить_объект_КМ(gartaro.datamart.Процедура_над_должником procHelper, string ID_Object)
        {
            return FindExposureObject(procHelper, ID_Object);
        }

        /// <summary>
        /// Reads the whole file into memory, so size is the exact byte count and md5 is the hex
        /// hash of those bytes.
        /// </summary>
        private Документ_к_ОбъектуКМ GetDocument(string fullPath)
        {
            var content = File.ReadAllBytes(fullPath);
            var md5 = Md5Hasher.ComputeHex(content);
            return new Документ_к_ОбъектуКМ()
            {
                filename = Path.GetFileName(fullPath),
                size = content.Length,
                md5 = md5
            };
        }


        /// <summary>
        /// Copies the debtor's identifiers and the case data into a new header object. An empty
        /// SNILS is stored as null, while the other fields are copied as they are.
        /// </summary>
        private gartaro.datamart.Процедура_над_должником CreateProcHelper(DataTransferProcedureInfo procInfo)
        {

            gartaro.datamart.Процедура_над_должником procHelper = new gartaro.datamart.Процедура_над_должником();
            procHelper.Должник.ОГРН = procInfo.DebtorInfo.OGRN;
            procHelper.Должник.СНИЛС = string.IsNullOrEmpty(procInfo.DebtorInfo.SNILS) ? null : procInfo.DebtorInfo.SNILS;
            procHelper.Должник.ИНН = procInfo.DebtorInfo.INN;
            procHelper.Должник.Наименование = procInfo.DebtorInfo.ShortName;
            procHelper.Процедура.Тип = procInfo.ProcType;
            procHelper.Процедура.Номер_дела = procInfo.CaseNo;
            return procHelper;
        }

        /// <summary>
        /// Maps each group id of the procedure to the id used for classification. An empty result
        /// gives an empty map, and lookups then fall back to the raw group id.
        /// </summary>
        private Dictionary<Guid, Guid> ПолучитьРодителей()
        {
            var parents = new Dictionary<Guid, Guid>();
            ItemGroupDS result = OBVEVO.Data.BO.ItemGroupBO.GetList(ManProcId);
            if (result.ItemGroup.Rows.Count > 0)
            {
                foreach (ItemGroupDS.ItemGroupRow row in result.ItemGroup)
                {
                    // A category that meets this condition maps to its parent group. Every
                    // other category maps to itself, so a lookup always yields a group-level key.
                    // A duplicate group id would make Add throw.
                    if (row.iscustom && !row.Isparent_group_idNull())
                    {
                        parents.Add(row.group_id, row.parent_group_id);
                    }
                    else
                    {
                        parents.Add(row.group_id, row.group_id);
                    }
                }
            }
            return parents;
        }

        private List<ОбъектКМ_для_экспозиции> ПолучитьОбъектыКМ()
        {
            // Ordinary items and debtor debts come from two separate sources, and both are merged
            // into one list.
            ItemsForBiddingDS cList = OBVEVO.Data.BO.ItemListBO.GetDatamartItemsForBidding(ManProcId);
            ItemsForBiddingDS buList = OBVEVO.Data.BO.DeptorDebtsBO.GetDatamartItemsForBidding(ManProcId);

            IEnumerable<ItemsForBiddingDS.ItemsForBiddingRow> allBiddings = null;
            // Whichever sources have rows are combined and sorted by item_id. When both are empty,
            // an empty list is returned straight away.
            if (cList.ItemsForBidding.Rows.Count > 0 && buList.ItemsForBidding.Rows.Count > 0)
            {
                allBiddings = cList.ItemsForBidding.Concat(buList.ItemsForBidding).OrderBy(d => d.item_id);
            }
            else if (cList.ItemsForBidding.Rows.Count > 0)
            {
                allBiddings = cList.ItemsForBidding.OrderBy(d => d.item_id);
            }
            else if (buList.ItemsForBidding.Rows.Count > 0)
            {
                allBiddings = buList.ItemsForBidding.OrderBy(d => d.item_id);
            }
            else
            {
                return new List<ОбъектКМ_для_экспозиции>();
            }

            // Закладываем список объектов КМ для экспозиции
            List<ОбъектКМ_для_экспозиции> result = new List<ОбъектКМ_для_экспозиции>();

            foreach (var item in allBiddings)
            {
                ОбъектКМ_для_экспозиции exposureBiddingObj = new ОбъектКМ_для_экспозиции();
                exposureBiddingObj.Круг_лиц_с_доступом = ПолучитьКругЛиц(item);
                // Items visible to nobody, neither to all nor to selected professionals, are
                // skipped without an event.
                if (exposureBiddingObj.Круг_лиц_с_доступом.ToAll || exposureBiddingObj.Круг_лиц_с_доступом.ToSelectedPro)
                {
                    // A debtor debt is exported only when the debtor's INN is filled, and ordinary
                    // items always pass this check.
                    if (!item.is_debtor_debt || !string.IsNullOrEmpty(item.debitor_inn))
                    {
                        if (!item.Isgroup_idNull() && Родители.ContainsKey(item.group_id))
                        {
                            Guid Parent = Родители[item.group_id];
                            // Items whose group resolves to VAT or cash are dropped before any
                            // field is filled, so no incomplete-object event fires for them.
                            if (Parent == НДС || Parent == ДенежныеСредства)
                            {
                                // НДС и денежные средства на витрину не передаются
                                continue;
                            }
                        }
                        // Fills the identifier, classification, address, category, name, stage,
                        // ОКАТО and description that the completeness check below needs.
                        ЗаполнитьЗначенияПоУмолчанию(item, exposureBiddingObj);

                        // Объекты без категории, классификации ЕФРСБ, ОКАТО или стадии на витрину не передаются
                        if (string.IsNullOrEmpty(exposureBiddingObj.Категория) ||
                            exposureBiddingObj.КлассификацияЕФРСБ == null ||
                            exposureBiddingObj.КлассификацияЕФРСБ.Count == 0 ||
                            string.IsNullOrEmpty(exposureBiddingObj.ОКАТО) ||
                            string.IsNullOrEmpty(exposureBiddingObj.Стадия))
                        {
                            // Incomplete objects go only to subscribers and are not returned.
                            ОбъектКМПустой?.Invoke(exposureBiddingObj);
                        }
                        else
                        {
                            result.Add(exposureBiddingObj);
                        }
                    }
                }
            }
            return result;
        }

        #region ЗаполнениеОписанияЛотов

        // ЗаполнитьЗначенияПоУмолчанию
        private void ЗаполнитьЗначенияПоУмолчанию(ItemsForBiddingDS.ItemsForBiddingRow row, gartaro.datamart.ОбъектКМ_для_экспозиции exposureBiddingObj)
        {
            // item_id as a string is the object id used for photo folders and lookups.
            exposureBiddingObj.ID_Object = row.item_id.ToString();


            if (!string.IsNullOrEmpty(row.fedresurs_class_json))
            {
                // This deserialization has no try block, so malformed classification JSON throws
                // out of the enumeration.
                exposureBiddingObj.КлассификацияЕФРСБ = JsonConvert.DeserializeObject<List<Efrsb_property_class>>(row.fedresurs_class_json);
            }

            if (row.is_debtor_debt)
            {
                if (!string.IsNullOrEmpty(row.debitor_address))
                {
                    exposureBiddingObj.Адрес = row.debitor_address;
                }
            }
            else
            {
                if (!string.IsNullOrEmpty(row.json))
                {
                    try
                    {
                        // For ordinary items the address comes from the JSON requisites. A parse
                        // failure leaves the address unset and is logged once per item.
                        RealEstateInfo requisites = JsonConvert.DeserializeObject<RealEstateInfo>(row.json);
                        exposureBiddingObj.Адрес = requisites.Address;
                    }
                    catch
                    {
                        if (!НедостатокИнформации.ContainsKey(row.item_id))
                        {
                            НедостатокИнформации.Add(row.item_id, false);
                            string str = РеквизитыОшибки(row);
                            LOG.Error($"{str}");
                        }
                    }
                }
            }

            // Casts the numeric category id to the enum and stores its display name. An empty name
            // later marks the object incomplete.
            exposureBiddingObj.Категория = BiddingItemCategoriesExtensions.GetNameByValue((BiddingItemCategories)row.category_id);
            exposureBiddingObj.Краткое_наименование = row.name;
            // A debtor debt whose debtor INN has 12 characters gets a numbered placeholder name
            // and an empty address, e.g. "Без наименования 1", then "Без наименования 2".
            if (row.is_debtor_debt && !string.IsNullOrEmpty(row.debitor_inn) && row.debitor_inn.Length == 12)
            {
                exposureBiddingObj.Краткое_наименование = string.Format("Без наименования {0}", НомераПоПорядку);
                exposureBiddingObj.Адрес = string.Empty;
                НомераПоПорядку++;
            }

            exposureBiddingObj.Стадия = BiddingItemStagesExtensions.GetNameByValue((BiddingItemStages)row.bidding_stage_id);
            // A null result here marks the object incomplete in ПолучитьОбъектыКМ.
            exposureBiddingObj.ОКАТО = ПолучитьОКАТО(row);

            // Runs last and needs Родители, which EnumerateDigests loads beforehand.
            ЗаполнитьОписаниеЛота(row, exposureBiddingObj);
        }

        /// <summary>
        /// Строка для лога
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private string РеквизитыОшибки(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            // Builds the message logged when an item's JSON cannot be parsed. It includes the item
            // id so the row can be found.
            StringBuilder строка = new StringBuilder();
            строка.Append("Объект передан на витрину без заполнения полей, отображаемых в webPP.");
            строка.Append(" Генератор ожидал увидеть информацию по образцу: 'Целый объект - право, не требующее государственной регистрации'.");
            строка.AppendFormat(" Сведения по объекту взяты из сериализованного реестра. Номер строки в реестре {0}", row.item_id);
            return строка.ToString();
        }

        /// <summary>
        /// Группы имущества
        /// </summary>
        private static readonly Guid Здания = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings);
        private static readonly Guid Сооружения = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions);
        private static readonly Guid ЗемельныеУчастки = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot);
        private static readonly Guid ОбособленныеПомещения = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace);
        private static readonly Guid НезавершенноеСтроительство = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteConstruction);

        private static readonly Guid КраткосрочныеВложения = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShortInvestments);
        private static readonly Guid ДолгосрочныеВложения = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LongInvestments);

        private static readonly Guid Запасы = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Resources);
        private static readonly Guid ПрочиеВнеоборотные = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ExtrafloatingOthers);
        private static readonly Guid Прочие = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Others);
        private static readonly Guid Оборудование = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment);

        private static readonly Guid Транспорт = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport);
        private static readonly Guid НезавершенноеПроизводство = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteProduction);
        /// <summary>
        /// VAT and cash are used only to exclude items in ПолучитьОбъектыКМ, and they match no
        /// description branch.
        /// </summary>
        private static readonly Guid НДС = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax);
        private static readonly Guid ДенежныеСредства = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets);

        /// <summary>
        /// Заполнить развёрнутое описание лота по группе имущества
        /// </summary>
        /// <param name="row"></param>
        /// <param name="exposureBiddingObj"></param>
        private void ЗаполнитьОписаниеЛота(ItemsForBiddingDS.ItemsForBiddingRow row, ОбъектКМ_для_экспозиции exposureBiddingObj)
        {
            // A row without a group keeps Guid.Empty. A group missing from Родители is used as it
            // is.
            Guid ИндКодКатегории = Guid.Empty;
            if (!row.Isgroup_idNull())
            {
                if (Родители.ContainsKey(row.group_id))
                    ИндКодКатегории = Родители[row.group_id];
                else
                    ИндКодКатегории = row.group_id;
            }

            // Недвижимость
            if (ЭтоНедвижимость(ИндКодКатегории))
            {
                // The branches are checked in order and at most one applies. A group outside all
                // of them leaves the description unset.
                exposureBiddingObj.Развёрнутое_описание = ПолучитьОписаниеНедвижимости(row);
            }
            // Транспорт
            else if (ИндКодКатегории == Транспорт)
            {
                exposureBiddingObj.Развёрнутое_описание = ПолучитьОписаниеТранспорта(row);
            }
            // Прочее имущество
            else if (ЭтоПрочееИмущество(ИндКодКатегории))
            {
                exposureBiddingObj.Развёрнутое_описание = ПолучитьОписаниеПрочего(row);
            }
            // Финансовые вложения
            else if (ЭтоФинансовыеВложения(ИндКодКатегории))
            {
                exposureBiddingObj.Развёрнутое_описание = ПолучитьОписаниеВложений(row);
            }
            // Незавершенное производство
            else if (ИндКодКатегории == НезавершенноеПроизводство)
            {
                exposureBiddingObj.Развёрнутое_описание = ПолучитьОписаниеПроизводства(row);
            }
        }

        /// <summary>
        /// Описание объекта недвижимости
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private string ПолучитьОписаниеНедвижимости(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            StringBuilder sb = new StringBuilder();

            // Without JSON only the shared encumbrance, funds and comment parts are added.
            if (!string.IsNullOrEmpty(row.json))
            {
                RealEstateInfo requisites = null;
                try
                {
                    requisites = JsonConvert.DeserializeObject<RealEstateInfo>(row.json);
                }
                catch
                {
                    if (!НедостатокИнформации.ContainsKey(row.item_id))
                    {
                        НедостатокИнформации.Add(row.item_id, false);
                        string str = РеквизитыОшибки(row);
                        LOG.Error($"{str}");
                    }
                }
                // For example, area 40 and right "собственность" give "Площадь объекта
                // недвижимости, кв.м: 40; Вид права: собственность". Each part is added only when
                // present, with "; " between parts.
                if (requisites != null)
                {
                    if (requisites.SquareObject > 0)
                    {
                        sb.AppendFormat("Площадь объекта недвижимости, кв.м: {0}", requisites.SquareObject);
                    }
                    if (!string.IsNullOrEmpty(requisites.Appointment))
                    {
                        if (sb.Length > 0) sb.Append("; ");
                        sb.AppendFormat("Назначение объекта: {0}", requisites.Appointment);
                    }
                    if (!string.IsNullOrEmpty(requisites.KadastrNumber))
                    {
                        if (sb.Length > 0) sb.Append("; ");
                        sb.AppendFormat("Кадастровый номер: {0}", requisites.KadastrNumber);
                    }
                    //Вид права
                    if (!string.IsNullOrEmpty(requisites.VidRight))
                    {
                        if (sb.Length > 0) sb.Append("; ");
                        sb.AppendFormat("Вид права: {0}", requisites.VidRight);
                    }

                }
            }

            // The shared parts are appended after the type-specific ones, and the first letter is
            // then capitalised.
            ЗаполнитьОписаниеСредствами(row, sb);
            Верхреистр(sb);
            return sb.ToString();
        }

        /// <summary>
        /// Описание транспорта
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private string ПолучитьОписаниеТранспорта(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            StringBuilder sb = new StringBuilder();

            // The made_year value is written only when the column is not null.
            if (!row.Ismade_yearNull())
            {
                sb.AppendFormat("Должник ФЛ: {0}", row.made_year);
            }

            ЗаполнитьОписаниеСредствами(row, sb);
            Верхреистр(sb);
            return sb.ToString();
        }

        /// <summary>
        /// Описание прочего имущества
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private string ПолучитьОписаниеПрочего(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            StringBuilder sb = new StringBuilder();


            if (!row.Ismade_yearNull())
            {
                sb.AppendFormat("Должник ФЛ: {0}", row.made_year);
            }
            // Quantity is written only when positive, and currency is added only together with it.
            if (row.quantity > 0)
            {
                if (sb.Length > 0) sb.Append("; ");
                sb.AppendFormat("Цена предмета сервитута: {0}", row.quantity);
                if (!string.IsNullOrEmpty(row.valuta))
                {
                    sb.AppendFormat("; Валюта лота: {0}", row.valuta);
                }
            }

            ЗаполнитьОписаниеСредствами(row, sb);
            Верхреистр(sb);
            return sb.ToString();
        }

        /// <summary>
        /// Описание финансовых вложений
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private string ПолучитьОписаниеВложений(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            StringBuilder sb = new StringBuilder();

            // Investments have no type-specific fields, so the text is only the shared parts.
            ЗаполнитьОписаниеСредствами(row, sb);
            Верхреистр(sb);
            return sb.ToString();
        }

        /// <summary>
        /// Описание незавершенного производства
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private string ПолучитьОписаниеПроизводства(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            StringBuilder sb = new StringBuilder();

            // This branch does not call ЗаполнитьОписаниеСредствами, so encumbrances and comment
            // never appear here. Only the two prices, each when positive, are written.
            if (!row.Isprice_permanentNull() && row.price_permanent > 0)
            {
                sb.AppendFormat("Цена предмета сервитута: {0}", TextUtils.FormatDouble(row.price_permanent));
            }
            if (!row.Isprice_estimationNull() && row.price_estimation > 0)
            {
                sb.AppendFormat("{0}Средства должника: {1}", sb.Length > 0 ? "; " : string.Empty, TextUtils.FormatDouble(row.price_estimation));
            }

            Верхреистр(sb);
            return sb.ToString();
        }

        /// <summary>
        /// ЗаполнитьОписаниеСредствами
        /// </summary>
        /// <param name="row"></param>
        /// <param name="sb"></param>
        private void ЗаполнитьОписаниеСредствами(ItemsForBiddingDS.ItemsForBiddingRow row, StringBuilder sb)
        {
            //Обремнения предмета торгов
            if (ОбременияПредметовТоргов.ContainsKey(row.item_id))
            {
                // The separator goes in only when text already precedes it, so the result never
                // starts with "; ".
                if (sb.Length > 0) { sb.Append("; "); }
                sb.AppendFormat("Обременения предмета торгов: {0}", ОбременияПредметовТоргов[row.item_id]);
            }

            if (!row.Isprice_estimationNull() && row.price_estimation > 0)
            {
                // For example, an existing "Кадастровый номер: X" plus an estimation of 1500 gives
                // "Кадастровый номер: X; Средства должника: " followed by FormatDouble's rendering
                // of 1500.
                sb.AppendFormat("{0}Средства должника: {1}", sb.Length > 0 ? "; " : string.Empty, TextUtils.FormatDouble(row.price_estimation));
            }
            if (!string.IsNullOrEmpty(row.comment))
            {
                sb.AppendFormat("{0}Обременения, патенты и лицензии: {1}", sb.Length > 0 ? "; " : string.Empty, row.comment);
            }
        }

        /// <summary>
        /// Верхний регистр для базового описания
        /// </summary>
        /// <param name="sb"></param>
        private void Верхреистр(StringBuilder sb)
        {
            // An empty builder is left as is. Replace is limited to index 0 and count 1, so only
            // the first character changes: "площадь; п..." becomes "Площадь; п...".
            if (sb.Length > 0)
            {
                char ch = sb[0];
                string strFrom = ch.ToString();
                string strTo = strFrom.ToUpper();
                sb.Replace(strFrom, strTo, 0, 1);
            }
        }

        /// <summary>
        /// Краткосрочные и долгосрочные финансовые вложения
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        private bool ЭтоФинансовыеВложения(Guid id)
        {
            // Resolved group ids for short- and long-term financial investments.
            return id == КраткосрочныеВложения || id == ДолгосрочныеВложения;
        }

        /// <summary>
        /// Запасы, оборудование и прочее имущество
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        private bool ЭтоПрочееИмущество(Guid id)
        {
            // Resolved group ids for resources, other non-current assets, others and equipment.
            return id == Запасы || id == ПрочиеВнеоборотные || id == Прочие || id == Оборудование;
        }
        /// <summary>
        /// Здания, сооружения, земельные участки, помещения и незавершенное строительство
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        private bool ЭтоНедвижимость(Guid id)
        {
            // Resolved group ids that get the real-estate description built from the JSON
            // requisites.
            return id == Здания || id == Сооружения ||
                   id == ЗемельныеУчастки || id == ОбособленныеПомещения ||
                   id == НезавершенноеСтроительство;
        }

        /// <summary>
        /// Получить КругЛиц по строке
        /// </summary>
        /// <param name="row"></param>
        /// <returns></returns>
        private ExposureRecipients ПолучитьКругЛиц(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            // Copies both recipient flags. The selected professionals list is parsed only when the
            // pro flag is set and JSON is present.
            ExposureRecipients present = new ExposureRecipients();
            present.ToAll = row.recepient_all;
            present.ToSelectedPro = row.recepient_pro;
            if (row.recepient_pro && !string.IsNullOrEmpty(row.recepient_pro_json))
            {
                present.SelectedPro = JsonConvert.DeserializeObject<List<ExposureRecipientPro>>(row.recepient_pro_json);
                // A JSON list that parses empty, such as "[]", turns the pro flag off. With ToAll
                // also false, the item is then skipped.
                if (present.SelectedPro.Count == 0)
                {
                    present.ToSelectedPro = false;
                }
            }
            return present;
        }

        private string ПолучитьОКАТО(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            string АдресОКАТО = null;

            // Built once from the catalog's title and notes. A repeated title would make Add
            // throw.
            if (ОКАТО == null)
            {
                IEnumerable<Record> ОКАТОтаблица = EntryCatalog.BuildEntries();
                ОКАТО = new Dictionary<string, string>();
                foreach (Record стр in ОКАТОтаблица)
                {
                    ОКАТО.Add(стр.GetTitle(), стр.GetNotes());
                }
            }

            if (!row.Isregion_codeNull())
            {
                // The numeric region code is matched as text against the catalog titles. No match,
                // or a null code, returns null.
                var код = row.region_code.ToString();
                if (ОКАТО.ContainsKey(код))
                {
                    АдресОКАТО = ОКАТО[код];
                }
            }

            return АдресОКАТО;
        }

        #endregion


        /// <summary>
        /// Записать признак принятия на витрину
        /// </summary>
        public void ApplyAccessFlags(IEnumerable<Guid> ИмущесствоГуиды, bool ПринятВитрину)
        {
            // A null id set does nothing and does not load the lot flags.
            if (ИмущесствоГуиды == null) return;

            // Loaded on the first call and reused afterwards, so lots added later on the server
            // are not seen by this instance.
            if (ПризнакиЛотов == null)
            {
                ПризнакиЛотов = ВзятьУчастияИЛоты();
            }

            // Splits the ids by membership in ПризнакиЛотов. Both Where results are lazy and are
            // enumerated again inside each writer.
            var коренные = ИмущесствоГуиды.Where(ВзятьУчастияЛоты);
            var зависимые = ИмущесствоГуиды.Where(ВзятьУчастияИЛоты);

            ПерезаписатьПризнак(коренные, ПринятВитрину);
            ЗаписатьПризнакЛота(зависимые, ПринятВитрину);
        }

        /// <summary>
        /// Записать на сервер
        /// </summary>
        /// <param name="ИмущесствоГуиды"></param>
        /// <param name="ПринятВитрину"></param>
        private void ПерезаписатьПризнак(IEnumerable<Guid> ИмущесствоГуиды, bool ПринятВитрину)
        {
            // Empty or null sets return without touching the database.
            if (ИмущесствоГуиды == null) return;

            if (!ИмущесствоГуиды.Any()) return;

            // до трех раз звонка попытки до тех пор ломится в СУБД - иногда SOCKET ошибка
            int РазмерПакета = 3;

            // Up to three attempts, e.g. two generic failures followed by a success end at the
            // break. A third failure is rethrown.
            for (int Попытка = 0; Попытка < РазмерПакета; Попытка++)
            {
                try
                {
                    OBVEVO.Data.BO.ItemListBO.UpdateAtDMForBiddingByItemId(ИмущесствоГуиды, ПринятВитрину);
                }
                catch (Exception e)
                {
                    // A wrapped exception whose innermost cause is a SocketException is rethrown
                    // at once, without retrying.
                    if (e.InnerException != null)
                    {
                        if (e.GetBaseException() is System.Net.Sockets.SocketException)
                        {
                            throw;
                        }
                    }

                    if (Попытка + 1 >= РазмерПакета)
                    {
                        throw;
                    }
                    continue;
                }
                // Success leaves the loop, so the update runs only once.
                break;
            }
        }

        /// <summary>
        /// Записать на сервер
        /// </summary>
        /// <param name="ЛотГуиды"></param>
        /// <param name="ПринятВитрину"></param>
        private void ЗаписатьПризнакЛота(IEnumerable<Guid> ЛотГуиды, bool ПринятВитрину)
        {
            // Same flow as ПерезаписатьПризнак, but it writes through the debtor-debt routine.
            if (ЛотГуиды == null) return;

            if (!ЛотГуиды.Any()) return;

            // до трех раз звонка попытки до тех пор ломится в СУБД - иногда SOCKET ошибка
            int РазмерПакета = 3;

            for (int Попытка = 0; Попытка < РазмерПакета; Попытка++)
            {
                try
                {
                    // Any exception from this call goes through the same socket check and attempt
                    // count as in ПерезаписатьПризнак.
                    OBVEVO.Data.BO.DeptorDebtsBO.UpdateAtDMForBiddingByItemId(ЛотГуиды, ПринятВитрину);
                }
                catch (Exception e)
                {
                    if (e.InnerException != null)
                    {
                        if (e.GetBaseException() is SocketException)
                        {
                            throw;
                        }
                    }

                    if (Попытка + 1 >= РазмерПакета)
                    {
                        throw;
                    }
                    continue;
                }
                break;
            }
        }

        /// <summary>
        /// Признаки лотов процедуры
        /// </summary>
        /// <returns></returns>
        private Dictionary<Guid, bool> ВзятьУчастияИЛоты()
        {
            // Returns the procedure's debtor-debt ids that ApplyAccessFlags uses for routing.
            return OBVEVO.Data.BO.DeptorDebtsBO.GetDMItemsForBiddingIdsAndStatus(ManProcId);
        }

        private bool ВзятьУчастияЛоты(Guid ИмуществоГуид)
        {
            // True for ids absent from the lot flags, which go to the item-list update.
            return !ПризнакиЛотов.ContainsKey(ИмуществоГуид);
        }
        private bool ВзятьУчастияИЛоты(Guid ИмуществоГуид)
        {
            // True for ids present in the lot flags, which go to the debtor-debt update.
            return ПризнакиЛотов.ContainsKey(ИмуществоГуид);
        }
    }
}
