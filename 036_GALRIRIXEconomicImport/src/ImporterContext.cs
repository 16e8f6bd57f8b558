/*
 * Builds and indexes the set of cell parsers an import format offers. PredefinedBase creates one
 * instance of each type listed by TypesUsualParsers on first access to TableParsers, then lets
 * PrepTableParsers adjust the result, for example by adding groups. TableParsers keeps these plain
 * parsers together with named GroupParsers and, on demand, merges both into one dictionary keyed
 * by parser Id, which name lookups then search. Both the parser table and the dictionary are built
 * once and cached.
 */
using System;
using OBVEVO.Common.CS.BLL;
using System.Collections.Generic;
using System.Linq;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Предобавленные парсеры: пустой и обычный текст.
	/// </summary>
	public abstract class PredefinedBase
	{
        #region TableParsers TableParsers
        private TableParsers tableParsers = null;
        public TableParsers TableParsers
        {
            get
            {
                // Created on first read and then reused, so TypesUsualParsers and PrepTableParsers
                // each run at most once per instance.
                if (tableParsers == null)
                {
                    tableParsers = new TableParsers();
                    tableParsers.Parsers = InitUsualParsers();
                    PrepTableParsers(tableParsers);
                }

                return tableParsers;
            }
        }
        #endregion

        protected abstract Type[] TypesUsualParsers
        {
            get;
        }

        #region protected ICellParser[] InitUsualParsers()
        protected ICellParser[] InitUsualParsers()
        {
            List<ICellParser> list = new List<ICellParser>();

            foreach (Type type in TypesUsualParsers)
            {
                // Each listed type needs a public parameterless constructor and must implement
                // ICellParser; otherwise CreateInstance or the cast throws.
                object parser = Activator.CreateInstance(type);
                list.Add((ICellParser)parser);
            }

            return list.ToArray();
        }
        #endregion

        #region protected virtual void PrepTableParsers(TableParsers table_parsers)
        /// <summary>
        /// При необходимости можно переопределить для работы с группами.
        /// </summary>
        protected virtual void PrepTableParsers(TableParsers table_parsers)
        {
            
        }
        #endregion

        #region public abstract ICellParser FindParserById(char id)
        public abstract ICellParser FindParserById(char id);
        #endregion
    }

    public class TableParsers
    {
        #region public ICellParser[] Parsers
        public ICellParser[] Parsers = new ICellParser[0];
        #endregion

        #region public GroupParsers[] GroupParsers
        public GroupParsers[] GroupParsers = new GroupParsers[0];
        #endregion

        #region Создание HashParsers на месте
        private Dictionary<char, ICellParser> hashParsers = null;
        public Dictionary<char, ICellParser> HashParsers
        {
            get
            {
                // Filled on first read only; parsers or groups assigned to Parsers or GroupParsers
                // after that do not reach the dictionary.
                if (hashParsers == null)
                {
                    hashParsers = new Dictionary<char, ICellParser>();

                    AddGroupToHash(hashParsers, Parsers);

                    // Group parsers go into the same dictionary as the plain ones, so an Id must
                    // be unique across Parsers and every group.
                    if (this.GroupParsers != null)
                        foreach (var gp in GroupParsers)
                            AddGroupToHash(hashParsers, gp.Parsers);
                }

                return hashParsers;
            }
        }

        private void AddGroupToHash(Dictionary<char, ICellParser> hash_parsers, ICellParser[] parsers)
        {
            if (parsers != null)
                foreach (ICellParser parser in parsers)
                {
                    // A repeated Id throws instead of replacing the earlier parser; a null array
                    // is skipped.
                    if (hash_parsers.ContainsKey(parser.Id)) throw new Exception("Уже есть id парсера");
                    hash_parsers.Add(parser.Id, parser);
                }
        }

        /// <summary>
        /// Searches all hashed parsers, plain and grouped, and returns the first whose Name
        /// matches, or null.
        /// </summary>
        public ICellParser FindParserByName(string parserName)
        {
            var parser = FindParserByName(parserName, HashParsers.Values.ToArray<ICellParser>());
            if (parser != null) return parser;

            return null;
        }
        #endregion
        #region public ICellParser FindParserByName(string name, ICellParser[] parsers)
        /// <summary>
        /// Names are compared ordinally and case-sensitively; a null parsers array makes
        /// FirstOrDefault throw.
        /// </summary>
        public ICellParser FindParserByName(string name, ICellParser[] parsers)
        {
            return parsers.FirstOrDefault<ICellParser>(b => b.Name == name);
        }
        #endregion

    }

    /// <summary>
    /// Для шаблона -- к таким парсерами привязаны пользовательские поля.
    /// Кроме того, они привязаны к шаблону, а не к реестру!
    /// </summary>
    public class GroupParsers
    {
        #region public string Name
        private string name;
        public string Name
		{
            get { return name; }
            set { name = value; }
        }
        #endregion

        #region public ICellParser[] Parsers
        private ICellParser[] parsers;
        public ICellParser[] Parsers
        {
            get { return parsers; }
            set { parsers = value; }
        }
        #endregion

        #region public GroupParsers(string name, ICellParser[] parsers)
        public GroupParsers(string name, ICellParser[] parsers)
		{
            Name = name;
            Parsers = parsers;
		}
        #endregion

    }
}
