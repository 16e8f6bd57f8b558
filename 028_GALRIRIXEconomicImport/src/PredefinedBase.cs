/*
 * Supplies a TableParsers for a predefined import format, built lazily: it creates an instance of
 * each parser type that a subclass lists, then lets a hook adjust the table.
 */
using System;
using System.Collections.Generic;


using System.Xml.Serialization;
using System.Linq;

namespace GALRIRIX.Economic.Import
{
    public abstract class PredefinedBase
    {
        private TableParsers _tableParsers;

        public TableParsers TableParsers
        {
            get
            {
                // Built on first access and then cached, so every later caller shares the same
                // parser instances, and PrepTableParsers runs once, after Parsers is filled.
                if (_tableParsers == null)
                {
                    _tableParsers = new TableParsers();
                    _tableParsers.Parsers = InitUsualParsers();
                    PrepTableParsers(_tableParsers);
                }
                return _tableParsers;
            }
        }

        /// <summary>
        /// Типы используемых парсеров - их создавать через реультат следующей функции
        /// </summary>
        protected abstract Type[] TypesUsualParsers
        {
            get;
        }

        /// <summary>
        /// Creates a new instance of each listed type, in list order, through its public
        /// parameterless constructor; Activator throws for a type without such a constructor, and
        /// the cast fails for a type that is not an ICellParser.
        /// </summary>
        protected ICellParser[] InitUsualParsers()
        {            
            List<ICellParser> parserTypesList = new List<ICellParser>();
            foreach (Type type in TypesUsualParsers)
                parserTypesList.Add((ICellParser)Activator.CreateInstance(type));
            return parserTypesList.ToArray();
        }

#region Precalculated Lists

        public abstract ICellParser FindParserById(char id);

        protected virtual void PrepTableParsers(TableParsers table_parsers)
        {
        }
#endregion
    }
}
