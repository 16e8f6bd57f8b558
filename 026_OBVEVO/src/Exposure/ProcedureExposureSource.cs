namespace Exposure
{
    using gartaro.datamart;
    using static gartaro.datamart.Client;
    using Exception = System.Exception;
    using Newtonsoft.Json;
    using OBVEVO.Data;
    using OBVEVO.Data.BO;
    using OBVEVO.DataExchange;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Text;
    
    /// <summary>
    /// Провайдер данных для отправки на витрину данных
    /// </summary>
    class ProcedureExposureSource : IИсточник_имущества_в_LORDATEC_для_экспозиции2
    {
        /// <summary>
        /// Лог (для внутреннего использования при отладке)
        /// </summary>
        private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(ProcedureExposureSource));

        /// <summary>
        /// Максимально допустимый размер вкладываемого документа (20 мегабайт)
        /// </summary>
        const int MaxAttachmentSize = 20 * 1024 * 1024;

        /// <summary>
        /// Графические расширения допустимых форматов файлов для вывода изображений КМ на экспозиции (допустимые форматы вложений)
        /// </summary>
        private readonly static string[] _graghicsFileExtensions = new[] { ".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tiff", ".tga", ".pdf", ".docx", ".doc" };

        /// <summary>
        /// Квалификатор "Недвижимое имущество"
        /// </summary>
        private readonly static Guid RealEstateDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.RealEstate);

        /// <summary>
        /// Квалификатор недвижимого имущества (условно-ликвидное)
        /// </summary>
        private readonly static Guid ConditionallyRealEstateId = DBCommon.GetGuid(DBCommon.SystemItemGroups.ConditionallyEstate);

        /// <summary>
        /// Квалификатор недвижимого имущества (подгруппа условно-ликвидного)
        /// </summary>
        private readonly static Guid SubconditionallyRealEstateId = DBCommon.GetGuid(DBCommon.SystemItemGroups.SubconditionallyEstate);

        /// <summary>
        /// Квалификатор недвижимого имущества (неликвидное)
        /// </summary>
        private readonly static Guid IlliquidRealEstateId = DBCommon.GetGuid(DBCommon.SystemItemGroups.IlliquidEstate);

        /// <summary>
        /// Квалификатор недвижимого имущества (подгруппа неликвидного)
        /// </summary>
        private readonly static Guid SubIlliquidRealEstateId = DBCommon.GetGuid(DBCommon.SystemItemGroups.SubIlliquidEstate);

        /// <summary>
        /// Квалификатор "Дебиторские задолженности"
        /// </summary>
        private readonly static Guid DebtorDebtDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.DeptorsDebt);

        /// <summary>
        /// Квалификатор дебиторской задолженности
        /// </summary>
        private readonly static Guid ReceivablesDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Receivables);

        /// <summary>
        /// Квалификатор движимого имущества
        /// </summary>
        private readonly static Guid MovablePropertyDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Movable);

        /// <summary>
        /// Квалификатор "Неликвидные"
        /// </summary>
        private readonly static Guid IlliquidDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Illiquid);

        /// <summary>
        /// Квалификатор "Условно-ликвидные"
        /// </summary>
        private readonly static Guid ConditionallyLiquidDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.ConditionallyLiquid);

        /// <summary>
        /// Квалификатор "Утвержденные расходы"
        /// </summary>
        private readonly static Guid AdditionalExpensesDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.ApprovedExpenses);

        /// <summary>
        /// Квалификатор "Иное имущество"
        /// </summary>
        private readonly static Guid OtherPropertyDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.Others);

        /// <summary>
        /// Квалификатор "Условная дебиторская задолженность"
        /// </summary>
        private readonly static Guid ConditionalReceivablesDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.ConditionalReceivables);

        /// <summary>
        /// Квалификатор, объекты которого не выгружаются на витрину
        /// </summary>
        private readonly static Guid AdditionalDocumentationDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.AdditionalDocumentation);

        /// <summary>
        /// Квалификатор, объекты которого не выгружаются на витрину
        /// </summary>
        private readonly static Guid AdditionalMaterialsDomainId = DBCommon.GetGuid(DBCommon.SystemItemGroups.AdditionalMaterials);

        /// <summary>
        /// Событие о том, что был пропущен документ, т.к. слишком большой размер ~20MB
        /// </summary>
        public event Action<string, long> SkipLargeAttachment;

        /// <summary>
        /// Событие о том, что был пропущен объект
        /// </summary>
        public event Action<ОбъектКМ_для_экспозиции> SkipObject;

        /// <summary>
        /// Ссылка на процедуру над должником
        /// </summary>
        public Процедура_над_должником Procedure => _Procedure;

        /// <summary>
        /// Ссылка на процедуру над должником
        /// </summary>
        Процедура_над_должником _Procedure;

        /// <summary>
        /// Ссылка на папку с изображениями КМ для процедуры над должником
        /// </summary>
        string _photosFolder;

        /// <summary>
        /// Ссылка на id процедуры над должником, для которой ожидается отправка данных по объектам КМ
        /// </summary>
        Guid _procedureId;

        /// <summary>
        /// Счетчик для именования физических лиц
        /// </summary>
        int _non_identical_name_counter = 1;

        /// <summary>
        /// Словарь для хранения категорий необходимых данных
        /// </summary>
        Dictionary<Guid, Guid> _groups;

        /// <summary>
        /// Словарь для хранения сведений о залогодержателях
        /// </summary>
        Dictionary<Guid, string> _pawnholderList;

        /// <summary>
        /// Коллекция объектов КМ для экспозиции
        /// </summary>
        List<ОбъектКМ_для_экспозиции> _exposures = null;

        /// <summary>
        /// Словарь для хранения неразвернутых в JSON данных вкладок с описанием связанных объектов
        /// </summary>
        Dictionary<Guid, bool> _AttachedObjectsJSON_null = new Dictionary<Guid, bool>();

        /// <summary>
        /// Словарь с идентификаторами и с ОКАТО
        /// </summary>
        Dictionary<string, string> _regionOKATO = null;

        /// <summary>
        /// Словарь содержит идентификаторы объектов из таблицы [debtordebt]
        /// </summary>
        private Dictionary<Guid, bool> _debtordebtAsset = null;

        /// <summary>
        /// Инициализатор
        /// </summary>
        /// <param name="procedureInfo">Информация о процедуре</param>
        public ProcedureExposureSource(DataTransferProcedureInfo procedureInfo)
        {
            _Procedure = BuildProcedure(procedureInfo);
            _photosFolder = procedureInfo.PhotosFolder;
            _procedureId = procedureInfo.ManProcID;
        }

        /// <summary>
        /// Подготовить документ для загрузки на сервер
        /// </summary>
        /// <param name="процедура"></param>
        /// <param name="ID_Object"><see cref="ОбъектКМ_для_экспозиции.ID_Object"/></param>
        /// <param name="filename">Имя документа</param>
        public Документ_для_экспозиции_на_загрузку Подготовить_документ_для_загрузки(Процедура_над_должником процедура, string ID_Object, string filename)
        {
            var doc = new Документ_для_экспозиции_на_загрузку() { ID_Object = ID_Object, filename = filename };
            if (процедура == _Procedure)
            {
                var imagesDir = Path.Combine(_photosFolder, ID_Object);
                var imageFile = Path.Combine(imagesDir, filename);
                var ext = Path.GetExtension(filename);
                if (!string.IsNullOrEmpty(ext)) ext = ext.ToLower();
                if (!_graghicsFileExtensions.Contains(ext))
                    return doc;
                if (File.Exists(imageFile))
                {
                    var fi1 = new FileInfo(imageFile);
                    if (fi1.Length <= MaxAttachmentSize)
                    {
                        doc.content = File.ReadAllBytes(imageFile);
                    }
                }
            }
            if (doc.content == null) doc.content = new byte[0];
            return doc;
        }

        /// <summary>
        /// Получить объект КМ - для сверки переданных данных с данными в "Локальном дворе"
        /// </summary>
        /// <param name="процедура"></param>
        /// <param name="ID_Object"><see cref="ОбъектКМ_для_экспозиции.ID_Object"/></param>
        public ОбъектКМ_для_экспозиции Получить_объект_КМ(Процедура_над_должником процедура, string ID_Object)
        {
            if (_Procedure != процедура) return null;
            return _exposures.FirstOrDefault(i => i.ID_Object == ID_Object);
        }

        /// <summary>
        /// Дополнительный метод для получения истории статусов
        /// </summary>
        /// <param name="процедура"></param>
        /// <param name="ID_Objects"></param>
        /// <returns></returns>
        public List<ОбъектКМ_для_экспозиции> Получить_объекты_КМ(Процедура_над_должником процедура, IList<string> ID_Objects)
        {
            if (_Procedure != процедура) return new List<ОбъектКМ_для_экспозиции>();
            var exposures = new List<ОбъектКМ_для_экспозиции>();
            foreach (var obj in _exposures)
            {
                if (ID_Objects.Contains(obj.ID_Object))
                {
                    exposures.Add(obj);
                }
            }
            return exposures;
        }

        /// <summary>
        /// Получить дайджесты объектов КМ 
        /// </summary>
        /// <param name="процедура"></param>
        public IEnumerator<ОбъектКМ_для_экспозиции_digest> Читать_все_объекты_КМ(Процедура_над_должником процедура)
        {
            if (процедура != _Procedure) yield break;

            //выборка групп
            _groups = GetGroups();

            //выборка информации по залогам
            _pawnholderList = ItemListBO.GetItemsClaimList(_procedureId);

            _exposures = GetItems();
            foreach (var i in _exposures)
            {
                var digest = new ОбъектКМ_для_экспозиции_digest()
                {
                    ID_Object = i.ID_Object,
                    md5 = i.md5() // md5 полности сформированного объекта КМ
                };

                //документы
                var imagesDir = Path.Combine(_photosFolder, i.ID_Object);
                if (Directory.Exists(imagesDir))
                {
                    var fileList = Directory.GetFiles(imagesDir);
                    foreach (var file in fileList)
                    {
                        var ext = Path.GetExtension(file);
                        if (!string.IsNullOrEmpty(ext)) ext = ext.ToLower();
                        if (!_graghicsFileExtensions.Contains(ext)) //допустимые форматы вложений
                            continue;

                        var f1 = new FileInfo(file);
                        if (f1.Length > MaxAttachmentSize)
                        {
                            SkipLargeAttachment?.Invoke(f1.Name, f1.Length);
                        }
                        else
                        {
                            var doc = BuildDocument(file);
                            digest.Документы.Add(doc);
                        }
                    }
                }

                yield return digest;
            }
        }

        /// <summary>
        /// Формирует документ для загрузки на витрину данных
        /// </summary>
        /// <param name="fnamee">Имя файла для формирования документа</param>
        /// <returns></returns>
        Документ_к_ОбъектуКМ BuildDocument(string fnamee)
        {
            var cont = File.ReadAllBytes(fnamee);
            var md5 = Hash.md5(cont);
            var doc = new Документ_к_ОбъектуКМ()
            {
                filename = Path.GetFileName(fnamee),
                size = cont.Length,
                md5 = md5
            };
            return doc;
        }

        /// <summary>
        /// Формирует процедуру над должником для выгрузки на витрину данных
        /// </summary>
        /// <param name="info">Объект, содержащий информацию о процедуре над должником</param>
        /// <returns>Процедура над должником для выгрузки на витрину данных</returns>
        Процедура_над_должником BuildProcedure(DataTransferProcedureInfo info)
        {
            var procedure = new Процедура_над_должником();
            procedure.Должник.ОГРН = info.DebtorInfo.OGRN;

            string snils = null;
            if (!string.IsNullOrEmpty(info.DebtorInfo.SNILS))
            {
                snils = info.DebtorInfo.SNILS;
            }
            procedure.Должник.СНИЛС = snils;
            procedure.Должник.ИНН = info.DebtorInfo.INN;
            procedure.Должник.Наименование = info.DebtorInfo.ShortName;
            procedure.Процедура.Тип = info.ProcType;
            procedure.Процедура.Номер_дела = info.CaseNo;
            return procedure;
        }

        /// <summary>
        /// Собрать данные о категориях
        /// </summary>
        /// <returns>Словарь с данными категорий с общим родителем</returns>
        Dictionary<Guid, Guid> GetGroups()
        {
            var groups = new Dictionary<Guid, Guid>();
            var dataTable = ItemGroupBO.GetList(_procedureId);
            if (dataTable.ItemGroup.Count > 0)
            {
                foreach (ItemGroupDS.ItemGroupRow row in dataTable.ItemGroup)
                {
                    if (row.iscustom && !row.Isparent_group_idNull())
                    {
                        groups.Add(row.group_id, row.parent_group_id);
                    }
                    else
                    {
                        groups.Add(row.group_id, row.group_id);
                    }
                }
            }
            return groups;
        }

        /// <summary>
        /// Возвращает список объектов КМ
        /// </summary>
        /// <returns>Список объектов КМ</returns>
        private List<ОбъектКМ_для_экспозиции> GetItems()
        {
            // получение объектов торгов

            // полученик объектов торгов
            var taskLotBiddingDS = ItemListBO.GetDatamartItemsForBidding(_procedureId);

            // получение объектов торгов задолженности должника
            var taskLotDebtorDebtDS = DeptorDebtsBO.GetDatamartItemsForBidding(_procedureId);

            IEnumerable<ItemsForBiddingDS.ItemsForBiddingRow> items = null;
            if (taskLotBiddingDS.ItemsForBidding.Count > 0 && taskLotDebtorDebtDS.ItemsForBidding.Count > 0)
            {
                items = taskLotBiddingDS.ItemsForBidding.Concat(taskLotDebtorDebtDS.ItemsForBidding).OrderBy(i => i.item_id);
            }
            else if (taskLotBiddingDS.ItemsForBidding.Count > 0)
            {
                items = taskLotBiddingDS.ItemsForBidding.OrderBy(i => i.item_id);
            }
            else if (taskLotDebtorDebtDS.ItemsForBidding.Count > 0)
            {
                items = taskLotDebtorDebtDS.ItemsForBidding.OrderBy(i => i.item_id);
            }
            else
            {
                return new List<ОбъектКМ_для_экспозиции>();
            }

            var exposures = new List<ОбъектКМ_для_экспозиции>();
           
            foreach (var item in items)
            {
                var exposure = new ОбъектКМ_для_экспозиции
                {
                    Круг_лиц_с_доступом = GetExposureRecipients(item)
                };
                if (!exposure.Круг_лиц_с_доступом.ToAll && !exposure.Круг_лиц_с_доступом.ToSelectedPro)
                {
                    continue;
                }

                if (item.is_debtor_debt && string.IsNullOrEmpty(item.debitor_inn))
                {
                    continue;
                }

                if (!item.Isgroup_idNull() && _groups.ContainsKey(item.group_id))
                {
                    var parentGroupId = _groups[item.group_id];
                    if (parentGroupId == AdditionalDocumentationDomainId || parentGroupId == AdditionalMaterialsDomainId)
                    {
                        continue;
                    }
                }

                BuildExposure(item, exposure);

                if (!string.IsNullOrEmpty(exposure.Категория) && exposure.КлассификацияЕФРСБ != null && exposure.КлассификацияЕФРСБ.Count > 0 && !String.IsNullOrEmpty(exposure.ОКАТО) && !String.IsNullOrEmpty(exposure.Стадия))
                {
                    exposures.Add(exposure);
                    continue;
                }
                SkipObject?.Invoke(exposure);
            }
            return exposures;
        }

        /// <summary>
        /// Формирует объект для выгрузки его на витрину данных
        /// </summary>
        /// <param name="item">Объект данных полученный из БД</param>
        /// <param name="exposure">Объект для формирования</param>
        private void BuildExposure(ItemsForBiddingDS.ItemsForBiddingRow item, ОбъектКМ_для_экспозиции exposure)
        {
            exposure.ID_Object = item.item_id.ToString();
            if (!string.IsNullOrEmpty(item.fedresurs_class_json))
            {
                exposure.КлассификацияЕФРСБ = JsonConvert.DeserializeObject<List<Efrsb_property_class>>(item.fedresurs_class_json);
            }

            if (item.is_debtor_debt)
            {
                if (!string.IsNullOrEmpty(item.debitor_address))
                {
                    exposure.Адрес = item.debitor_address;
                }
            }
            else
            {
                if (!string.IsNullOrEmpty(item.json))
                {
                    try
                    {
                        var realEstateInfo = JsonConvert.DeserializeObject<OBVEVO.Domain.ItemInfo.RealEstateInfo>(item.json);
                        exposure.Адрес = realEstateInfo.Address;
                    }
                    catch
                    {
                        if (!_AttachedObjectsJSON_null.ContainsKey(item.item_id))
                        {
                            _AttachedObjectsJSON_null.Add(item.item_id, false);
                            var msg = GetMessageForJsonDeserializeError(item);
                            _log.Error(msg);
                        }
                    }
                }
            }
            exposure.Категория = GARTARO.Domain.BiddingItemCategoriesExtensions.GetNameByValue((GARTARO.Domain.BiddingItemCategories)item.category_id);
            exposure.Краткое_наименование = item.name;
            if (item.is_debtor_debt && !string.IsNullOrEmpty(item.debitor_inn))
            {
                if (item.debitor_inn.Length == 12)
                {
                    exposure.Краткое_наименование = $"ФизЛицо{_non_identical_name_counter}";
                    exposure.Адрес = string.Empty;
                    _non_identical_name_counter++;
                }
            }
            exposure.Стадия = GARTARO.Domain.BiddingItemStagesExtensions.GetNameByValue((GARTARO.Domain.BiddingItemStages)item.bidding_stage_id);
            exposure.ОКАТО = GetOKATO(item);

            BuildDescription(item, exposure);
        }

        private string GetMessageForJsonDeserializeError(ItemsForBiddingDS.ItemsForBiddingRow item)
        {
            StringBuilder strb = new StringBuilder();
            strb.Append("Отправка объекта на витрину данных для подготовки к торгам - ");
            strb.Append("Ошибка при десериализации данных с вкладки \"Информация об объекте\". ");
            strb.AppendFormat("Идентификатор объекта: {0}.", item.item_id);
            return strb.ToString();
        }

        /// <summary>
        /// Формирует развернутое описание для выгрузки
        /// </summary>
        /// <param name="item">Описание объекта из с БД</param>
        /// <param name="exposure">Описание объекта для выгрузки</param>
        private void BuildDescription(ItemsForBiddingDS.ItemsForBiddingRow item, ОбъектКМ_для_экспозиции exposure)
        {
            var groupId = Guid.Empty;
            if (!item.Isgroup_idNull())
            {
                if (_groups.ContainsKey(item.group_id))
                {
                    groupId = _groups[item.group_id];
                }
                else
                {
                    groupId = item.group_id;
                }
            }
            if (IsRealEstate(groupId))
            {
                exposure.Развёрнутое_описание = GetRealEstateDescription(item);
                return;
            }
            if (groupId == OtherPropertyDomainId)
            {
                exposure.Развёрнутое_описание = GetOtherPropertyDescription(item);
                return;
            }
            if (IsMovableProperty(groupId))
            {
                exposure.Развёрнутое_описание = GetMovablePropertyDescription(item);
                return;
            }
            if (IsReceivables(groupId))
            {
                exposure.Развёрнутое_описание = GetReceivableDescription(item);
                return;
            }
            if (groupId == ConditionalReceivablesDomainId)
            {
                exposure.Развёрнутое_описание = GetConditionalReceivableDescription(item);
                return;
            }
        }

        /// <summary>
        /// Формирует развернутое описание типа "Недвижимое имущество"
        /// </summary>
        /// <param name="item">Объект из БД</param>
        /// <returns>Строковое представление</returns>
        private string GetRealEstateDescription(ItemsForBiddingDS.ItemsForBiddingRow item)
        {
            var info = new StringBuilder();
            if (!string.IsNullOrEmpty(item.json))
            {   
                OBVEVO.Domain.ItemInfo.RealEstateInfo realEstateInfo = null;
                try
                {
                    realEstateInfo = JsonConvert.DeserializeObject<OBVEVO.Domain.ItemInfo.RealEstateInfo>(item.json);
                }
                catch
                {
                    if (!_AttachedObjectsJSON_null.ContainsKey(item.item_id))
                    {
                        _AttachedObjectsJSON_null.Add(item.item_id, false);
                        var msg = GetMessageForJsonDeserializeError(item);
                        _log.Error(msg);
                    }
                }
                if (realEstateInfo != null)
                {
                    if (realEstateInfo.SquareObject > 0)
                    {
                        info.AppendFormat("площадь: {0} кв. м.", realEstateInfo.SquareObject);
                    }
                    if (!string.IsNullOrEmpty(realEstateInfo.Appointment))
                    {
                        if (info.Length > 0) info.Append(", ");
                        info.AppendFormat("назначение: {0}", realEstateInfo.Appointment);
                    }
                    if (!string.IsNullOrEmpty(realEstateInfo.KadastrNumber))
                    {
                        if (info.Length > 0) info.Append(", ");
                        info.AppendFormat("кадастровый номер: {0}", realEstateInfo.KadastrNumber);
                    }
                    if (!string.IsNullOrEmpty(realEstateInfo.VidRight))
                    {
                        if (info.Length > 0) info.Append(", ");
                        info.AppendFormat("вид права, доля в праве: {0}", realEstateInfo.VidRight);
                    }
                }
            }
            BuildDescription(item, info);
            Capitalize(info);
            return info.ToString();
        }

        /// <summary>
        /// Формирует развернутое описание типа "Иное имущество"
        /// </summary>
        /// <param name="item">Объект из БД</param>
        /// <returns>Строковое представление</returns>
        private string GetOtherPropertyDescription(ItemsForBiddingDS.ItemsForBiddingRow item)
        {
            var info = new StringBuilder();
            if (!item.Ismade_yearNull())
            {
                info.AppendFormat("год выпуска: {0} г.", item.made_year);
            }
            BuildDescription(item, info);
            Capitalize(info);
            return info.ToString();
        }

        /// <summary>
        /// Формирует развернутое описание типа "Движимое имущество"
        /// </summary>
        /// <param name="item">Объект из БД</param>
        /// <returns>Строковое представление</returns>
        private string GetMovablePropertyDescription(ItemsForBiddingDS.ItemsForBiddingRow item)
        {
            var info = new StringBuilder();
            if (!item.Ismade_yearNull())
            {
                info.AppendFormat("год выпуска: {0} г.", item.made_year);
            }
            if (item.quantity > 0)
            {
                if (info.Length > 0) info.Append(", ");
                info.AppendFormat("количество: {0}", item.quantity);
                if (!string.IsNullOrEmpty(item.valuta))
                {
                    info.AppendFormat(" {0}", item.valuta);
                }
            }
            BuildDescription(item, info);
            Capitalize(info);
            return info.ToString();
        }

        /// <summary>
        /// Формирует развернутое описание типа "Дебиторская задолженность"
        /// </summary>
        /// <param name="item">Объект из БД</param>
        /// <returns>Строковое представление</returns>
        private string GetReceivableDescription(ItemsForBiddingDS.ItemsForBiddingRow item)
        {
            var info = new StringBuilder();
            BuildDescription(item, info);
            Capitalize(info);
            return info.ToString();
        }

        /// <summary>
        /// Формирует развернутое описание типов "Недвижимое имущество", "Иное имущество", "Движимое имущество" и "Дебиторская задолженность"
        /// </summary>
        /// <param name="item">Объект из БД</param>
        /// <param name="info">Буфер, куда добавлять описание</param>
        private void BuildDescription(ItemsForBiddingDS.ItemsForBiddingRow item, StringBuilder info)
        {
            if (_pawnholderList.ContainsKey(item.item_id))
            {
                if (info.Length > 0) info.Append(", ");
                info.AppendFormat("залогодержатель: {0}", _pawnholderList[item.item_id]);
            }
            if (!item.Isprice_estimationNull() && item.price_estimation > 0)
            {
                if (info.Length > 0) info.Append(", ");
                info.AppendFormat("оценочная стоимость: {0} руб.", OBVEVO.Common.StringUtils.FormatCurrency(item.price_estimation));
            }
            if (!string.IsNullOrEmpty(item.comment))
            {
                if (info.Length > 0) info.Append(", ");
                info.AppendFormat("информация из вкладки “Примечания”: {0}", item.comment);
            }
        }

        /// <summary>
        /// Формирует развернутое описание типа "Условная дебиторская задолженность"
        /// </summary>
        /// <param name="item">Объект из БД</param>
        /// <returns>Строковое представление</returns>
        private string GetConditionalReceivableDescription(ItemsForBiddingDS.ItemsForBiddingRow item)
        {
            var info = new StringBuilder();
            if (!item.Isprice_permanentNull() && item.price_permanent > 0)
            {
                info.AppendFormat("сумма задолженности (текущая): {0} руб.", OBVEVO.Common.StringUtils.FormatCurrency(item.price_permanent));
            }
            if (!item.Isprice_estimationNull() && item.price_estimation > 0)
            {
                if (info.Length > 0) info.Append(", ");
                info.AppendFormat("оценочная стоимость: {0} руб.", OBVEVO.Common.StringUtils.FormatCurrency(item.price_estimation));
            }
            Capitalize(info);
            return info.ToString();
        }

        /// <summary>
        /// Преобразует первый символ строки к верхнему регистру
        /// </summary>
        /// <param name="buffer"></param>
        private void Capitalize(StringBuilder buffer)
        {
            if (buffer.Length > 0)
            {
                var ch1 = buffer[0].ToString();
                var ch2 = ch1.ToUpper();
                buffer.Replace(ch1, ch2, 0, 1);
            }
        }

        /// <summary>
        /// Check if item belongs to Receivable category
        /// </summary>
        /// <param name="id">item's group id</param>
        /// <returns>true if object is receivable</returns>
        private bool IsReceivables(Guid id)
        {
            return id == DebtorDebtDomainId || id == ReceivablesDomainId;
        }

        /// <summary>
        /// Check if item belongs to Movable Property category
        /// </summary>
        /// <param name="id">item's group id</param>
        /// <returns>true if object is movable property</returns>
        private bool IsMovableProperty(Guid id)
        {
            return id == MovablePropertyDomainId || id == IlliquidDomainId || id == ConditionallyLiquidDomainId
                || id == AdditionalExpensesDomainId;
        }

        /// <summary>
        /// Check if item belongs to Real Estate category
        /// </summary>
        /// <param name="id">item's group id</param>
        /// <returns>true if object is real estate</returns>
        private bool IsRealEstate(Guid id)
        {
            return id == RealEstateDomainId || id == ConditionallyRealEstateId
                || id == SubconditionallyRealEstateId || id == IlliquidRealEstateId
                || id == SubIlliquidRealEstateId;
        }

        /// <summary>
        /// Получить признак доступности объекта
        /// </summary>
        /// <param name="row">Строка объекта торгов</param>
        /// <returns>Возвращает признак доступности объекта</returns>
        private ExposureRecipients GetExposureRecipients(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            var exposureRecipients = new ExposureRecipients();
            exposureRecipients.ToAll = row.recepient_all;
            exposureRecipients.ToSelectedPro = row.recepient_pro;
            if (row.recepient_pro && !string.IsNullOrEmpty(row.recepient_pro_json))
            {
                exposureRecipients.SelectedPro = JsonConvert.DeserializeObject<List<ExposureRecipientPro>>(row.recepient_pro_json);
                if (exposureRecipients.SelectedPro.Count == 0)
                    exposureRecipients.ToSelectedPro = false;
            }
            return exposureRecipients;
        }

        /// <summary>
        /// Возвращает ОКАТО
        /// </summary>
        /// <param name="row">Строка из таблицы торгов</param>
        /// <returns>Возвращает ОКАТО</returns>
        private string GetOKATO(ItemsForBiddingDS.ItemsForBiddingRow row)
        {
            string result = null;
            if (_regionOKATO == null)
            {
                var list = RegionAddressDictionary.GetAllRegion();
                _regionOKATO = new Dictionary<string, string>();
                foreach (var item in list)
                {
                    _regionOKATO.Add(item.Code, item.OKATO);
                }
            }
            if (!row.Isregion_codeNull())
            {
                var key = row.region_code.ToString();
                if (_regionOKATO.ContainsKey(key))
                {
                    result = _regionOKATO[key];
                }
            }
            return result;
        }

        /// <summary>
        /// Метод для установки запрета удаления объекта торгов из витрины данных
        /// </summary>
        /// <param name="removeItemIds"> Коллекция идентификаторов объектов торгов для вывода объекта</param>
        /// <param name="isUpdate">Значение для установки запрета на обновление/удаление данных с витрины</param>
        public void UpdateBiddingFlags(IEnumerable<Guid> removeItemIds, bool isUpdate)
        {
            if (removeItemIds == null) return;
            if (_debtordebtAsset == null)
            {
                _debtordebtAsset = GetIem();
            }

            var itemIds = removeItemIds.Where(IsItem);
            var debtordebdIds = removeItemIds.Where(IsDebtordebt);

            SetResetDMForBiddingItem(itemIds, isUpdate);
            SetResetDMForBiddingDebtordebt(debtordebdIds, isUpdate);
        }

        /// <summary>
        /// Установить признак недоступности объекта торгов
        /// </summary>
        /// <param name="itemIds">Идентификаторы объектов торгов</param>
        /// <param name="isUpdate">Обновить/удалить имущество</param>
        private void SetResetDMForBiddingItem(IEnumerable<Guid> itemIds, bool isUpdate)
        {
            if (itemIds == null || !itemIds.Any()) return;

            // установка запрета на обновление/удаление имеет значимость для данных из DM

            Int32 cnt_max_retry = 3;
            Int32 cnt_retry = 0;
            while (cnt_retry < cnt_max_retry)
            {
                try
                {
                    ItemListBO.UpdateAtDMForBiddingByItemId(itemIds, isUpdate);
                }
                catch (Exception ex)
                {
                    if (ex.InnerException != null)
                    {
                        Exception baseEx = ex.GetBaseException();
                        if (baseEx is System.Net.Sockets.SocketException)
                        {
                            throw;
                        }
                    }
                    ++cnt_retry;
                    if (cnt_retry >= cnt_max_retry) throw;
                    continue;
                }
                return;
            }
        }

        /// <summary>
        /// Установить признак недоступности объекта задолженности должника
        /// </summary>
        /// <param name="itemIds">Идентификаторы объектов задолженности должника</param>
        /// <param name="isUpdate">Обновить/удалить имущество</param>
        private void SetResetDMForBiddingDebtordebt(IEnumerable<Guid> itemIds, bool isUpdate)
        {
            if (itemIds == null || !itemIds.Any()) return;

            // установка запрета на обновление/удаление имеет значимость для данных из DM

            Int32 cnt_max_retry = 3;
            Int32 cnt_retry = 0;
            while (cnt_retry < cnt_max_retry)
            {
                try
                {
                    DeptorDebtsBO.UpdateAtDMForBiddingByItemId(itemIds, isUpdate);
                }
                catch (Exception ex)
                {
                    if (ex.InnerException != null)
                    {
                        Exception baseEx = ex.GetBaseException();
                        if (baseEx is System.Net.Sockets.SocketException)
                        {
                            throw;
                        }
                    }
                    ++cnt_retry;
                    if (cnt_retry >= cnt_max_retry) throw;
                    continue;
                }
                return;
            }
        }

        /// <summary>
        /// Получить DMForBiddingItemIdsAndStatus и map_id из таблицы item
        /// </summary>
        /// <returns>Список объектов</returns>
        private Dictionary<Guid, bool> GetIem()
        {
            return DeptorDebtsBO.GetDMItemsForBiddingIdsAndStatus(_procedureId);
        }

        /// <summary>
        /// Проверка - объект из базы debtordebt или item
        /// </summary>
        /// <param name="itemId">IdObject</param>
        /// <returns>Результат проверки</returns>
        private bool IsDebtordebt(Guid itemId) => _debtordebtAsset.ContainsKey(itemId);

        /// <summary>
        /// Проверка - объект из базы debtordebt или item
        /// </summary>
        /// <param name="itemId">IdObject</param>
        /// <returns>Результат проверки</returns>
        private bool IsItem(Guid itemId) => !_debtordebtAsset.ContainsKey(itemId);
    }
}
