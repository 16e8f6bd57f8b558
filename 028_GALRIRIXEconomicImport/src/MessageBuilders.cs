/*
 * Builds the status texts for writing economic items: a start line with the object count, and one
 * line per item, numbered from one, for a plain add, an add with transaction warnings, or an item
 * that already exists. InfoMessageBuilder stores the item name and its zero-based index, and the
 * two subclasses change only the wording.
 */
using System.Collections.Generic;
using System.Text;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Import
{
    public class StartMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
    {
        private long _count;

        public StartMessageBuilder(long length)
        {
            _count = length;
        }

        public string MessageText
        {
            get
            {
                // The long count is cast to int only to choose the word form; the number itself is
                // printed in full.
                return string.Format(@"Начинается запись ({0} {1}).", _count, WordEnding.Objects.GetWordEnding((int)_count));
            }
        }
    }

    public class InfoMessageBuilder : OBVEVO.Common.CS.Common.IMessageBuilder
    {
        protected string _name_item;
        protected int i;

        public InfoMessageBuilder(string name_item, int i)
        {
            _name_item = name_item;
            this.i = i;
        }

        public virtual string MessageText
        {
            get
            {
                // The stored index is zero-based, so i = 0 prints as item 1.
                return string.Format("{0}-й элемент : <{1}>", i + 1, _name_item);
            }
        }
    }

    public class TransactionWarningsMessageBuilder : InfoMessageBuilder
    {
        private System.Collections.IEnumerable m_warnings;

        public TransactionWarningsMessageBuilder(string name_item, int i, System.Collections.IEnumerable warnings)
            : base(name_item, i)
        {
            m_warnings = warnings;
        }

        public override string MessageText
        {
            get
            {
                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("При добавлении {0}-го объекта <{1}>", i + 1, _name_item);
                // Each warning gets its own line, indented by two spaces; elements must be
                // strings, because foreach casts each one to string.
                foreach (string message in m_warnings)
                {
                    sb.Append("\r\n");
                    sb.Append("  ");
                    sb.Append(message);
                }
                return sb.ToString();
            }
        }
    }

    public class AlreadyExistsMessageBuilder : InfoMessageBuilder
    {
        public AlreadyExistsMessageBuilder(string name_item, int i)
            : base(name_item, i)
        {
        }

        public override string MessageText
        {
            get
            {
                return string.Format("{0}-й объект уже есть в базе (<{1}>)", i + 1, _name_item);
            }
        }
    }
}
