using System;
using System.Collections.Generic;
using System.Linq;

namespace GALRIRIX.Economic.Import
{
    public class TableParsers
    {
        /// <summary>
        /// парсеры однозначно идентифицированные по названию
        /// </summary>
        private Dictionary<char, ICellParser> _hash_parsers;

        /// <summary>
        /// Таблица парсеров - сумма usual Parsers и Goups parsers
        /// </summary>
        public Dictionary<char, ICellParser> HashParsers
        {
            get
            {
                // The hash is cached on first read; later changes to Parsers or GroupParsers are
                // not seen.
                if (_hash_parsers == null)
                {
                    _hash_parsers = new Dictionary<char, ICellParser>();
                    AddParsers(_hash_parsers, Parsers);
                    if (GroupParsers != null)
                    {
                        foreach (GroupParsers group in GroupParsers)
                            AddParsers(_hash_parsers, group.Parsers);
                    }
                }
                return _hash_parsers;
            }
        }
        private void AddParsers(Dictionary<char, ICellParser> h_p, ICellParser[] parsers)
        {
            if (parsers != null)
                foreach (ICellParser parser in parsers)
                {
                    // Ids must be unique across the usual parsers and all groups; a repeated id
                    // throws while the hash is being built.
                    if (h_p.ContainsKey(parser.Id))
                        throw new Exception("Уже есть id парсера");
                    h_p.Add(parser.Id, parser);
                }
        }

        /// <summary>
        /// Ищет парсер по "дружественному" имени - по крайней мере в этом предопределении, у парсера может быть много
        /// дружественных имён, но пока не больше одного дружественного имени.
        /// </summary>
        /// <param name="parserName">"Дружественное" имя парсера.</param>
        /// <returns>Парсер с указаным "дружественным" именем</returns>
        public ICellParser FindParserByName(string parserName)
        {
            // This searches only parsers already in the hash, so it also triggers the hash build.
            ICellParser retVal = this.FindParserByName(parserName, this.HashParsers.Values.ToArray()); 
            
            if( retVal != null ) 
                return retVal; 
            else 
                return null; 
        } 

        public ICellParser FindParserByName(string name,ICellParser[] parsers)  
        { 
            // Names are compared by exact, case-sensitive equality, and the first match wins.
            return parsers.FirstOrDefault( p => p.Name == name ); 
        } 

        /// <summary>
        /// Упрощённый список парсеров
        /// </summary>
        public ICellParser[] Parsers = new ICellParser[] { };

        public GroupParsers[] GroupParsers = new GroupParsers[] { };
    }

    public class GroupParsers
    {
        private string _group_name;
        private ICellParser[] _group_parsers;

        public string Name
        {
            get { return _group_name; }
            set { _group_name = value; }
        }

        public ICellParser[] Parsers
        {
            get { return _group_parsers; }
            set { _group_parsers = value; }
        }

        public GroupParsers(string name, ICellParser[] parsers)
        {
            Name = name;
            Parsers = parsers;
        }
    }
}
