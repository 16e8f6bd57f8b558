/*
 * Runs one synchronization of replica changes against the master database. Synchronize first
 * attaches relation links to each change. It then runs every conflict finder repeatedly, resolving
 * what each reports, until a full pass finds nothing. Last, it fills each change's Title from its
 * table's title template. Finders reach the engine through their Master property and read
 * ListObjectsChanges, so a resolution that clears IsCommit removes that change from later
 * searches.
 */
using DataAccess;
using MasterStore;
using Replica2;
using GALRIRIX.SyncData;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;

namespace Persistence
{
    /// <summary>
    /// Главный классы с синхронизации
    /// </summary>
    internal class SyncEngine
    {
        /// <summary>
        /// Главная база данных
        /// </summary>
        public MasterDatabase MasterDb;

        /// <summary>
        /// База данных репликатора
        /// </summary>
        public ReplicaDatabase ReplicaDb;

        /// <summary>
        /// Список изменений в реплике
        /// </summary>
        public List<ObjectSync> ChangesInReplica;

        /// <summary>
        /// Список с синхронизируемыми таблицами
        /// </summary>
        public List<TableSimple> Tables;

        /// <summary>
        /// Поисковики конфликтов
        /// </summary>
        public FinderConflicts[] Finders;

        /// <summary>
        /// Подтвержденные изменения в реплике
        /// </summary>
        public ObjectSync[] ListObjectsChanges
        {
            // Rebuilt as a new array on every read, so each finder's Find sees the IsCommit flags
            // as left by conflicts already resolved in the same pass.
            get
            {
                return ChangesInReplica.Where(c => c.IsCommit).ToArray();
            }
        }

        public SyncEngine(MasterDatabase master_db, ReplicaDatabase replica_db, List<ObjectSync> change_in_replica, List<TableSimple> tables, Type[] custom_finders)
        {
            this.MasterDb = master_db;
            this.ReplicaDb = replica_db;
            this.ChangesInReplica = change_in_replica;
            this.Tables = tables;
            this.Finders = CreateFinders(custom_finders);
        }

        /// <summary>
        /// Инициализация поисковиков конфликтов
        /// </summary>
        protected FinderConflicts[] CreateFinders(Type[] finders)
        {
            // Built-in finders come first and in this fixed order. Custom finders are appended
            // after them, so within a pass they see the state left by the built-in resolutions.
            var list = new List<FinderConflicts>()
            {
                new FinderConflictsDelete(this), 
                new FinderConflictsUpdate(this), 
                new FinderConflictsInsert1(this),
                new FinderConflictsInsert2(this),
            };
            if (finders != null)
            {
                foreach (var type in finders)
                {
                    // Activator.CreateInstance uses the public parameterless constructor, which
                    // leaves Master unset, so Master is assigned on the next line before the
                    // finder is used.
                    FinderConflicts finder = Activator.CreateInstance(type) as FinderConflicts;
                    finder.Master = this;
                    list.Add(finder);
                }
            }
            return list.ToArray();
        }

        /// <summary>
        /// Синхронизирует данные
        /// </summary>
        public void Synchronize()
        {
            AppendLinksToObjectSync();
            bool exists_conflict = false;
            int count = 0;
            // Each pass runs all finders and resolves every conflict found, and the loop repeats
            // while a pass found any, since resolutions change which changes are committed.
            // Example: a lone committed delete is un-committed in pass 1, pass 2 finds nothing,
            // and the loop ends with count 2.
            do
            {
                exists_conflict = false;
                foreach (var finder in Finders)
                {
                    foreach (var conf in finder.Find())
                    {
                        exists_conflict = true;
                        conf.Resolve();
                    }
                }
                count++;
                // More than 1000 passes means resolutions never settle, so synchronization aborts
                // with SyncException.
                if (count > 1000)
                    throw new SyncException("Произошло зацикливание при синхронизации, обратитесь к разработчикам");
            } while (exists_conflict == true);
            // Titles are built after the loop and for every change in ChangesInReplica, including
            // those un-committed by resolutions.
            AppendTitlesObjects();
        }

        /// <summary>
        /// Добавление заголовков
        /// </summary>
        private void AppendTitlesObjects()
        {
            foreach (var obj in ChangesInReplica)
            {
                // TableInfo is matched by table name ignoring case, and no match leaves the title
                // empty.
                TableInfo info = ((DatabaseBase)MasterDb).ListTableInfo.FirstOrDefault(c => string.Compare(c.Name, obj.Table.TableName, true) == 0);
                obj.Title = ParserTitleObjectSync(obj, info);
            }
        }

        /// <summary>
        /// Формирует заголовок объекта
        /// </summary>
        private string ParserTitleObjectSync(ObjectSync obj, TableInfo info)
        {
            // Each bracketed placeholder of TitleOne is replaced with a formatted value. The value
            // comes from a linked row when the placeholder names a table, and from the change's
            // own row otherwise. A placeholder whose row or column is not found stays unchanged.
            if (info == null || string.IsNullOrEmpty(info.TitleOne))
                return string.Empty;
            string titleOne = info.TitleOne;
            TitlePlaceholder[] arr = ParserTableTable(info.TitleOne, obj);
            for (int i = 0; i < arr.Length; i++)
            {
                TitlePlaceholder titem = arr[i];
                if (string.IsNullOrEmpty(titem.Table) == false)
                {
                    // Without a relation in the placeholder, the first relation link whose table
                    // name matches exactly, with case counted, is used.
                    if (titem.Link == null)
                        titem.Link = obj.Links.FirstOrDefault(c => string.Compare(titem.Table, c.Table.TableName) == 0);
                    if (titem.Link != null)
                    {
                        var master_row = FindLinkedRow(titem.Link);
                        if (master_row != null && master_row.Table.Columns.Contains(titem.Field))
                        {
                            var val = master_row[titem.Field];
                            var str_val = UtilsDatabase.FormatObject(val, titem.Format);
                            titleOne = titleOne.Replace(titem.Text, str_val);
                        }
                    }
                }
                else
                {
                    // Own-row placeholders need obj.Row, so for a change without a row they are
                    // left as written.
                    if (obj.Row != null && obj.Row.Row.Table.Columns.Contains(titem.Field))
                    {
                        var val = obj.Row.Row[titem.Field];
                        var str = UtilsDatabase.FormatObject(val, titem.Format);
                        titleOne = titleOne.Replace(titem.Text, str);
                    }
                }
            }
            return titleOne;
        }

        /// <summary>
        /// Парсит заголовок
        /// </summary>
        private TitlePlaceholder[] ParserTableTable(string str, ObjectSync obj)
        {
            List<TitlePlaceholder> lstResult = new List<TitlePlaceholder>();
            string pattern_fields = "\\[[^]]+\\]";
            foreach (Match m in Regex.Matches(str, pattern_fields))
            {
                string value = m.Value;
                string value_field = value.Replace("[", "").Replace("]", "");
                // Splits the token body into an optional table prefix with an optional
                // parenthesized relation, then the field, then an optional colon format. Example:
                // Sum:N2 has no dot, so the prefix is skipped, giving field Sum and format N2.
                // Parent(PId:Id).Name gives table Parent, relation PId:Id and field Name.
                string pattern_parts = string.Format("({0}(\\({1}\\))?\\.)?{2}(\\:{3})?", "(?<table>[^.()]+)", "(?<relation>[^.]+)", "(?<field>[^.:]+)", "(?<format>[^.]+)");
                Match m_parts = Regex.Match(value_field, pattern_parts);
                string table = m_parts.Groups["table"].Value.ToString();
                string field = m_parts.Groups["field"].Value.ToString();
                string format = m_parts.Groups["format"].Value.ToString();
                string relation = m_parts.Groups["relation"].Value.ToString();
                TitlePlaceholder item = new TitlePlaceholder();
                item.Text = m.Value;
                item.Table = table;
                item.Field = field;
                item.Format = format;
                if (string.IsNullOrEmpty(relation) == false)
                {
                    // For PId:Id, the row's PId value becomes the value of Id in the link, so the
                    // linked row is the one in Parent whose Id equals it.
                    Match m_relation = Regex.Match(relation, "(?<parent_id>[^:]+)\\:(?<child_id>[^:]+)");
                    string parent_id = m_relation.Groups["parent_id"].Value.ToString();
                    string child_id = m_relation.Groups["child_id"].Value.ToString();
                    if (string.IsNullOrEmpty(parent_id) == false && string.IsNullOrEmpty(child_id) == false && obj.Row.Row.Table.Columns.Contains(parent_id))
                    {
                        var val = obj.Row.Row[parent_id];
                        // First throws when the named table is not among Tables. The lookup
                        // ignores case.
                        TableSimple tbl = Tables.First(c => string.Compare(c.TableName, item.Table, true) == 0);
                        item.Link = new LinkObject(tbl, new string[] { parent_id }, new FieldValue[] { new FieldValue(child_id, val) });
                    }
                }
                lstResult.Add(item);
            }
            return lstResult.ToArray();
        }

        /// <summary>
        /// Добавление линков
        /// </summary>
        private void AppendLinksToObjectSync()
        {
            // For each master relation, every replica change on the parent table gets a link to
            // the child table whose child key columns carry the change's parent key values.
            // Example: KeysParent {A}, KeysChild {B} and a row with A = 5 give a link with B = 5.
            TableRelation[] relations = ((DatabaseBase)MasterDb).Relations.Relations;
            foreach (var relation in relations)
            {
                TableSimple tbl = Tables.First(c => c.TableName == relation.TableChild);
                IEnumerable<ObjectSync> objs = ChangesInReplica.Where(c => c.Table.TableName == relation.TableParent);
                foreach (var obj in objs)
                {
                    FieldValue[] arr_v = TableSync.GetFieldValues(obj.Row.Row, relation.KeysParent.ToArray());
                    // A change with any null or DBNull parent key value gets no link for this
                    // relation.
                    if (arr_v != null && arr_v.Count(c => c.Value == null || c.Value is DBNull) == 0)
                    {
                        List<FieldValue> keyChild = new List<FieldValue>();
                        // Child key names are paired with parent values by position, so both key
                        // lists must be in the same column order.
                        for (int i = 0; i < arr_v.Length; i++)
                            keyChild.Add(new FieldValue(relation.KeysChild[i], arr_v[i].Value));
                        obj.Links.Add(new LinkObject(tbl, relation.KeysParent.ToArray(), keyChild.ToArray()));
                    }
                }
            }
        }

        /// <summary>
        /// Проверяет, что данные есть среди добавленных изменений
        /// </summary>
        internal bool ExistsInChanges(IEnumerable<ObjectSync> objectsWithCommit, LinkObject link)
        {
            return FindInChanges(objectsWithCommit, link) != null;
        }

        /// <summary>
        /// Проверяет, что данные в БД-мастере существуют
        /// </summary>
        internal bool ExistsInMaster(MasterDatabase masterDb, LinkObject link)
        {
            return FindInMaster(masterDb, link) != null;
        }

        /// <summary>
        /// Возвращает строку данных из базы
        /// </summary>
        public DataRow FindLinkedRow(LinkObject link)
        {
            // Master takes precedence. The replica's group table is searched only when master has
            // no row for the link's child key values.
            DataRow row = FindInMaster(MasterDb, link);
            if (row == null)
                row = GetDataRowInReplicaDatabase(ReplicaDb, link);
            return row;
        }

        /// <summary>
        /// Возвращает строку данных, которую добавили в этом же транзакте
        /// </summary>
        public DataRow FindInChanges(IEnumerable<ObjectSync> objectsWithCommit, LinkObject link)
        {
            // Only inserted changes in the link's table count, so the returned row is one being
            // added in this same synchronization.
            List<ObjectSync> newObjects = objectsWithCommit.Where(c => (c.IsInsert == true && c.Table.TableName == link.Table.TableName)).ToList();
            ObjectSync obj = newObjects.FirstOrDefault(c => c.EqualByKeys(link.KeysChild));
            return obj == null ? null : obj.Row.Row;
        }

        /// <summary>
        /// Возвращает строку данных из БД-мастера
        /// </summary>
        public DataRow FindInMaster(MasterDatabase masterDb, LinkObject link)
        {
            TableSync tblMaster = masterDb.FindTable(link.Table.TableName);
            return tblMaster.FindRowByFields(link.KeysChild);
        }

        /// <summary>
        /// Возвращает строку данных из БД-репликатора
        /// </summary>
        public DataRow GetDataRowInReplicaDatabase(ReplicaDatabase replicaDb, LinkObject link)
        {
            TableSync tblReplica = replicaDb.FindGroupTable(link.Table.TableName);
            return tblReplica.FindRowByFields(link.KeysChild);
        }

        /// <summary>
        /// One parsed title placeholder. Text is the whole bracketed token used for replacement, an
        /// empty Table means the field comes from the change's own row, and Link is preset only
        /// when the token names a relation.
        /// </summary>
        public class TitlePlaceholder
        {
            public string Text { get; set; }

            public string Table { get; set; }

            public string Field { get; set; }

            public string Format { get; set; }

            public LinkObject Link { get; set; }
        }
    }
}
