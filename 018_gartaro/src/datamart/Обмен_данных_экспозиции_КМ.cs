using System;
using System.Collections.Generic;
using System.Linq;

namespace gartaro.datamart
{
    /// <summary>
    /// Compares the LORDATEC objects with the display site's objects as a merge of two key-ordered
    /// streams, and queues saves, removals and document changes. The merge position and the pending
    /// batches live in fields, so one instance runs one synchronisation at a time.
    /// </summary>
    public class Обмен_данных_экспозиции_КМ
    {
        public delegate void Запрос_объектов_с_витрины(int max_portion_size);
        public delegate void Получены_объекты_с_витрины(int total_count, int portion_size);
        public delegate void Отправка_информация_об_объектах_на_витрину(int объектов_на_сохранение, int объектов_на_удаление);
        public delegate void Отправлена_информация_об_объектах_на_витрину(List<ОбъектКМ_для_экспозиции> объекты_на_сохранение, List<string> объекты_на_удаление);
        public delegate void Отправка_документа_на_витрину(Документ_для_экспозиции_на_загрузку документ);
        public delegate void Отправлен_документ_на_витрину();
        public delegate void Отправка_списка_документов_для_удаления_с_витрины(string ID_Object, List<string> документы);
        public delegate void Отправлен_список_документов_для_удаления_с_витрины();

        public event Запрос_объектов_с_витрины on_Запрос_объектов_с_витрины;
        public event Получены_объекты_с_витрины on_Получены_объекты_с_витрины;
        public event Отправка_информация_об_объектах_на_витрину on_Отправка_информация_об_объектах_на_витрину;
        public event Отправлена_информация_об_объектах_на_витрину on_Отправлена_информация_об_объектах_на_витрину;
        public event Отправка_документа_на_витрину on_Отправка_документа_на_витрину;
        public event Отправлен_документ_на_витрину on_Отправлен_документ_на_витрину;
        public event Отправка_списка_документов_для_удаления_с_витрины on_Отправка_списка_документов_для_удаления_с_витрины;
        public event Отправлен_список_документов_для_удаления_с_витрины on_Отправлен_список_документов_для_удаления_с_витрины;

        private List<string> СохраняемоеИмущество = new List<string>();
        private Имущество_для_экспозиции ИзменениеВИмуществе = new Имущество_для_экспозиции();
        private List<Документ> Документы_для_загрузки = new List<Документ>();

        private Процедура_над_должником _МПР;
        private string _id_MProcedure;
        private IИсточник_имущества_в_LORDATEC_для_экспозиции Источник_LORDATEC;
        private IExposure_client Витрина_client;

        public Обмен_данных_экспозиции_КМ(IИсточник_имущества_в_LORDATEC_для_экспозиции источник_lordatec, IExposure_client витрина_client)
        {
            Источник_LORDATEC = источник_lordatec;
            Витрина_client = витрина_client;
        }

        /// <summary>
        /// Синхронизировать объекты КМ LORDATEC с имуществом на витрине экспозиции.
        /// </summary>
        /// <param name="апроцедура">Процедура, для которой происходит синхронизация</param>
        public void Синхронизировать_объекты_КМ_на_экспозицию(Процедура_над_должником апроцедура)
        {
            _МПР = апроцедура;

            _ЧитаемОбъектыПАУ = Источник_LORDATEC.Читать_все_объекты_КМ(_МПР);
            // An iterator body does not run here. The first portion is requested, and
            // _id_MProcedure set, only at the first MoveNext below. Every send needs that id, so
            // the display stream must be advanced before anything is flushed.
            _ЧитаемОбъектыВитрины = ИмуществоЛениво(Витрина_client, _МПР);
            ПолучитьТекущийОбъектПАУ();
            ПолучитьТекущийОбъектВитрины();

            // Each comparison advances at least one stream, so the loop ends once both are
            // exhausted.
            while (_Текущий_Объект_LORDATEC != null || _Текущий_Объект_Витрины != null)
            {
                СравнитьОбъекты(_Текущий_Объект_LORDATEC, _Текущий_Объект_Витрины);
            }
            // Sends whatever stayed under the batch thresholds. Assets go first, then documents.
            ОтправитьИзменения(ИзменениеВИмуществе, Витрина_client);

        }

        /// <summary>
        /// Выдать имущество ввиде отдельных объектов до тех пор, пока не прочитаем все порции имущества с витрины. Или на один раньше, если
        /// последняя порция была заполненой.
        /// </summary>
        /// <param name="Витрина_client">Клиент, с помощью которого читаем порции имущества с витрины</param>
        /// <param name="апроцедура">Процедура, для которой читаем имущество</param>
        /// <returns></returns>
        private IEnumerator<ОбъектКМ_для_экспозиции_digest> ИмуществоЛениво(IExposure_client Витрина_client, Процедура_над_должником апроцедура)
        {
            var цифровой_двойник_имущества = Запросить_порцию_имущества(Витрина_client, апроцедура);
            _id_MProcedure = цифровой_двойник_имущества.id_MProcedure;
            int total_count = цифровой_двойник_имущества.total_count;
            int syncronyzed = 0;
            // Paging is by key: each request asks for the objects after the last ID_Object seen.
            // Reading ends on an empty portion.
            while (0 != цифровой_двойник_имущества.portion.Count)
            {
                string последний_id = null;
                foreach (var объект in цифровой_двойник_имущества.portion)
                {
                    syncronyzed++;
                    последний_id = объект.ID_Object;
                    yield return объект;
                }
                // Stopping once the count yielded reaches total_count spares one request when the
                // last portion was full. For example, 200 objects read as two portions of 100 need
                // no third call.
                if (syncronyzed == total_count)
                    break;
                цифровой_двойник_имущества = Запросить_порцию_имущества(Витрина_client, апроцедура, последний_id);
            }
        }

        /// <summary>
        /// Запросить с витрины очередную порцию имущества, следующую за указанным объектом.
        /// </summary>
        /// <param name="Витрина_client">Клиент, с помощью которого читаем порцию имущества с витрины</param>
        /// <param name="апроцедура">Процедура, для которой читаем имущество</param>
        /// <param name="последний_id">Последний прочитанный объект; null - читать с начала</param>
        private Имущество_для_экспозиции_digest Запросить_порцию_имущества(IExposure_client Витрина_client, Процедура_над_должником апроцедура, string последний_id = null)
        {
            // Page size of each request to the display site. It is reported to the progress event
            // before the call.
            int max_portion_size = 100;
            on_Запрос_объектов_с_витрины?.Invoke(max_portion_size);
            var цифровой_двойник_имущества = Витрина_client.GetExposureAssetDigestsOrderedBy_ID_Object(апроцедура, последний_id, max_portion_size);
            on_Получены_объекты_с_витрины?.Invoke(цифровой_двойник_имущества.total_count, цифровой_двойник_имущества.portion.Count);
            return цифровой_двойник_имущества;
        }

        private void ПолучитьТекущийОбъектПАУ()
        {
            if (_ЧитаемОбъектыПАУ.MoveNext())
                _Текущий_Объект_LORDATEC = _ЧитаемОбъектыПАУ.Current;
            else
                _Текущий_Объект_LORDATEC = null;
        }
        private void ПолучитьТекущийОбъектВитрины()
        {
            if (_ЧитаемОбъектыВитрины.MoveNext())
                _Текущий_Объект_Витрины = _ЧитаемОбъектыВитрины.Current;
            else
                _Текущий_Объект_Витрины = null;
        }

        /// <summary>
        /// Сравнить объекты с LORDATEC и с витрины. С технической точки зрения сравнивается два сортированных по первичному ключу потока.
        /// Из потока с витрины заранее ничего не знаем.
        /// </summary>
        /// <param name="текущий_объект_LORDATEC">Текущий объект из LORDATEC. null означает, что объекты из LORDATEC закончились</param>
        /// <param name="текущий_объект_Витрины">Текущий объект с витрины. null означает, что объекты с витрины закончились</param>
        private void СравнитьОбъекты(ОбъектКМ_для_экспозиции_digest текущий_объект_LORDATEC, ОбъектКМ_для_экспозиции_digest текущий_объект_Витрины)
        {
            // A finished stream compares greater than any key, so leftovers on the LORDATEC side are
            // saved and leftovers on the display side are removed. Both sources must be ordered as
            // string.Compare orders ID_Object, which is culture-sensitive and case-sensitive.
            // Otherwise matching objects are missed and get removed and saved again.
            int compare = текущий_объект_LORDATEC == null ? 1
                : текущий_объект_Витрины == null ? -1
                : Math.Sign(string.Compare(текущий_объект_LORDATEC.ID_Object, текущий_объект_Витрины.ID_Object, false));
            switch (compare)
            {
                /* записываем объект из LORDATEC и его документы */
                case -1:
                    На_сохранение(текущий_объект_LORDATEC);
                    На_изменение_документов(текущий_объект_LORDATEC);
                    ПолучитьТекущийОбъектПАУ();
                    break;
                /* удаляем объект с витрины */
                case 1:
                    На_удаление(текущий_объект_Витрины);
                    ПолучитьТекущийОбъектВитрины();
                    break;
                /* идентичный первичный ключ
                 * 1) если разные объекты, записываем объект из LORDATEC: объект с витрины заменяется на объект из LORDATEC
                 * 2) в любом случае сверяем документы объекта из LORDATEC и объекта с витрины */
                case 0:
                    // Equal md5 leaves the object itself untouched, but its documents are still
                    // reconciled below.
                    if (текущий_объект_LORDATEC.md5 != текущий_объект_Витрины.md5)
                        На_сохранение(текущий_объект_LORDATEC);
                    На_изменение_документов(текущий_объект_LORDATEC, текущий_объект_Витрины);
                    ПолучитьТекущийОбъектПАУ();
                    ПолучитьТекущийОбъектВитрины();
                    break;
            }
        }

        /// <summary>
        /// Объект LORDATEC и объект на витрине одинаковы по объекту, но могут различаться
        /// в части документов: добавили документ, удалили документ, поправили документ.
        /// </summary>
        /// <param name="объект_LORDATEC"></param>
        /// <param name="объект_на_витрине"></param>
        private void На_изменение_документов(ОбъектКМ_для_экспозиции_digest объект_LORDATEC, ОбъектКМ_для_экспозиции_digest объект_на_витрине)
        {
            // Documents are matched only by filename. A document present on both sides under the
            // same name yields no change, whatever its content. If a name repeats on one side, the
            // last entry wins in the lookup.
            var raw_объект_на_витрине = new Dictionary<string, Документ_к_ОбъектуКМ>();
            if (объект_на_витрине.Документы != null)
                foreach (var doc in объект_на_витрине.Документы)
                    raw_объект_на_витрине[doc.filename] = doc;
            List<string> на_сохранение = null;
            var raw_объект_LORDATEC = new Dictionary<string, Документ_к_ОбъектуКМ>();
            if (объект_LORDATEC.Документы != null)
            foreach (var doc in объект_LORDATEC.Документы)
            {
                raw_объект_LORDATEC[doc.filename] = doc;
                if (!raw_объект_на_витрине.ContainsKey(doc.filename))
                {
                    if (на_сохранение == null)
                        на_сохранение = new List<string>();
                    на_сохранение.Add(doc.filename);
                }
            }
            List<string> на_удаление = null;
            if (объект_на_витрине.Документы != null)
            foreach (var doc in объект_на_витрине.Документы)
            {
                if (!raw_объект_LORDATEC.ContainsKey(doc.filename))
                {
                    if (на_удаление == null)
                        на_удаление = new List<string>();
                    на_удаление.Add(doc.filename);
                }
            }
            // The lists stay null when empty, and an entry is queued only when something is to be
            // uploaded or deleted.
            if (на_сохранение != null || на_удаление != null)
                Документы_для_загрузки.Add(
                    new Документ
                    {
                        ID_Object = объект_LORDATEC.ID_Object,
                        документы_на_сохранение = на_сохранение,
                        документы_на_удаление = на_удаление
                    });
        }

        private class Документ
        {
            public string ID_Object;
            public List<string> документы_на_удаление;
            public List<string> документы_на_сохранение;
        }

        private void На_удаление(ОбъектКМ_для_экспозиции_digest объект)
        {
            ИзменениеВИмуществе.ID_Object_ОбъектовКМ_для_удаления.Add(объект.ID_Object);
            ОтправитьИзмененияПоРазмеру(ИзменениеВИмуществе, Витрина_client);
        }

        private Процедура_над_должником _Процедура_над_должником()
        {
            return _МПР;
        }

        /// <summary>
        /// Добавление объекта для сохранения.
        /// </summary>
        /// <param name="объект">Добавляемый объект</param>
        private void На_сохранение(ОбъектКМ_для_экспозиции_digest объект)
        {
            СохраняемоеИмущество.Add(объект.ID_Object);
            ОтправитьИзмененияПоРазмеру(ИзменениеВИмуществе, Витрина_client);
        }

        /// <summary>
        /// An object new to the display site gets all its documents queued for upload and none for
        /// deletion. With no document list, nothing is queued.
        /// </summary>
        private void На_изменение_документов(ОбъектКМ_для_экспозиции_digest объект)
        {
            if (объект.Документы != null)
            {
                var документы = new List<string>();
                foreach (var doc in объект.Документы)
                    документы.Add(doc.filename);
                Документы_для_загрузки.Add(
                    new Документ
                    {
                        ID_Object = объект.ID_Object,
                        документы_на_удаление = null,
                        документы_на_сохранение = документы
                    });
            }
            ОтправитьИзмененияПоРазмеру(ИзменениеВИмуществе, Витрина_client);
        }

        /// <summary>
        /// Отправка изменений в имуществе.
        /// Если есть изменения и имущество, и документы. Сначала отправляется имущество, затем документы. 
        /// </summary>
        /// <param name="имущество">Имущество, для экспозиция, которое меняем</param>
        /// <param name="Витрина_client">Клиент витрины, чтобы отправлять изменения на нее</param>
        private void ОтправитьИзменения(Имущество_для_экспозиции имущество, IExposure_client Витрина_client)
        {
            if (СохраняемоеИмущество.Count > 0
                || имущество.ОбъектыКМ.Count > 0
                || имущество.ID_Object_ОбъектовКМ_для_удаления.Count > 0)
            {
                if (СохраняемоеИмущество.Count > 0)
                {
                    // A source that also implements IИсточник_имущества_в_LORDATEC_для_экспозиции2
                    // returns all pending objects in one call, which replaces ОбъектыКМ. Otherwise
                    // each object is fetched by its own call and appended.
                    var raw_source = Источник_LORDATEC as IИсточник_имущества_в_LORDATEC_для_экспозиции2;
                    if (raw_source != null)
                    {
                        имущество.ОбъектыКМ = raw_source.Получить_объекты_КМ(_Процедура_над_должником(), СохраняемоеИмущество);
                    }
                    else
                    {
                        foreach (var id_object in СохраняемоеИмущество)
                        {
                            var объект = Источник_LORDATEC.Получить_объект_КМ(_Процедура_над_должником(), id_object);
                            имущество.ОбъектыКМ.Add(объект);
                        }
                    }
                }
                on_Отправка_информация_об_объектах_на_витрину?.Invoke(имущество.ОбъектыКМ.Count, имущество.ID_Object_ОбъектовКМ_для_удаления.Count);
                // Assets are stored before documents are sent. A document entry is queued after
                // its object, so it goes out in the flush that stores the object or a later one.
                Витрина_client.StoreExposureAssets(_id_MProcedure, имущество);
                on_Отправлена_информация_об_объектах_на_витрину?.Invoke(имущество.ОбъектыКМ, имущество.ID_Object_ОбъектовКМ_для_удаления);
                // Pending lists are emptied only after the store call returns. If the call throws,
                // they stay queued.
                имущество.Clear();
                СохраняемоеИмущество.Clear();
            }
            ОтправитьИзменения_документов(имущество, Витрина_client);
        }

        private void ОтправитьИзменения_документов(Имущество_для_экспозиции имущество, IExposure_client Витрина_client)
        {
            if (Документы_для_загрузки.Count > 0)
            {
                foreach (var doc in Документы_для_загрузки)
                {
                    // For each object, removals are sent before uploads.
                    if (doc.документы_на_удаление != null && 0 < doc.документы_на_удаление.Count)
                    {
                        on_Отправка_списка_документов_для_удаления_с_витрины?.Invoke(doc.ID_Object, doc.документы_на_удаление);
                        Витрина_client.DeleteExposureDocuments(_id_MProcedure, doc.ID_Object, doc.документы_на_удаление);
                        on_Отправлен_список_документов_для_удаления_с_витрины?.Invoke();
                    }
                    var raw_source = Источник_LORDATEC as IИсточник_имущества_в_LORDATEC_для_экспозиции2;
                    // Uploads need IИсточник_имущества_в_LORDATEC_для_экспозиции2 to prepare the file.
                    // Without it, only the removals are sent.
                    if (raw_source != null && doc.документы_на_сохранение != null && 0 < doc.документы_на_сохранение.Count)
                    {
                        foreach (var docname in doc.документы_на_сохранение)
                        {
                            var документ = raw_source.Подготовить_документ_для_загрузки(_МПР, doc.ID_Object, docname);
                            on_Отправка_документа_на_витрину?.Invoke(документ);
                            Витрина_client.StoreExposureDocument(_id_MProcedure, документ);
                            on_Отправлен_документ_на_витрину?.Invoke();
                        }
                    }
                }
                // The queue is cleared after the whole loop. If a send throws midway, the entries
                // already sent stay queued too.
                Документы_для_загрузки.Clear();
            }
        }
        private void ОтправитьИзмененияПоРазмеру(Имущество_для_экспозиции имущество, IExposure_client Витрина_client)
        {
            int для_удаления = имущество.ID_Object_ОбъектовКМ_для_удаления.Count;
            int сохранить = СохраняемоеИмущество.Count;
            // Flushes when 10 removals or 100 saves are pending. The document queue has no limit
            // of its own and goes out with each such flush.
            if (10 <= для_удаления || 100 <= сохранить)
                ОтправитьИзменения(имущество, Витрина_client);
        }

        private IEnumerator<ОбъектКМ_для_экспозиции_digest> _ЧитаемОбъектыПАУ;
        private ОбъектКМ_для_экспозиции_digest _Текущий_Объект_LORDATEC = null;
        private IEnumerator<ОбъектКМ_для_экспозиции_digest> _ЧитаемОбъектыВитрины;
        private ОбъектКМ_для_экспозиции_digest _Текущий_Объект_Витрины = null;
    }
}
