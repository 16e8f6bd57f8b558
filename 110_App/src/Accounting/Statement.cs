/*
 * Holds the parts of an accounting statement, namely a header, a list of lines with an index into
 * it, an id, options, a context and debit and credit amounts keyed by Guid, each behind a get/set
 * method pair. The setters store whatever they are given, with no checks. IsValid is where every
 * part is checked together, so callers set all fields first and then call it.
 */
using System;
using System.Collections.Generic;

namespace Accounting
{
    class Statement
    {
        private PaymentService header;
        private IList<Transaction2> lines;
        /// <summary>
        /// Meant to select one entry of lines; IsValid accepts only 0 through lines.Count - 1.
        /// </summary>
        private Int32 index;
        private Guid id;
        private ReferenceNode options;
        private IShellWindow context;
        /// <summary>
        /// The setters store the caller's dictionary reference, so later changes made through
        /// either side are seen by both.
        /// </summary>
        private Dictionary<Guid, Decimal> debits;
        private Dictionary<Guid, Decimal> credits;

        public PaymentService GetHeader()
        {
            return this.header;
        }

        public void SetHeader(PaymentService value)
        {
            this.header = value;
        }

        public IList<Transaction2> GetLines()
        {
            return this.lines;
        }

        public void SetLines(IList<Transaction2> value)
        {
            this.lines = value;
        }

        public Int32 GetIndex()
        {
            return this.index;
        }

        public void SetIndex(Int32 value)
        {
            this.index = value;
        }

        public Guid GetId()
        {
            return this.id;
        }

        public void SetId(Guid value)
        {
            this.id = value;
        }

        public ReferenceNode GetOptions()
        {
            return this.options;
        }

        public void SetOptions(ReferenceNode value)
        {
            this.options = value;
        }

        public IShellWindow GetContext()
        {
            return this.context;
        }

        public void SetContext(IShellWindow value)
        {
            this.context = value;
        }

        public Dictionary<Guid, Decimal> GetDebits()
        {
            return this.debits;
        }

        public void SetDebits(Dictionary<Guid, Decimal> value)
        {
            this.debits = value;
        }

        public Dictionary<Guid, Decimal> GetCredits()
        {
            return this.credits;
        }

        public void SetCredits(Dictionary<Guid, Decimal> value)
        {
            this.credits = value;
        }

        /// <summary>
        /// Проверка атрибутов класса на NULL
        /// </summary>
        public Boolean IsValid()
        {
            if (GetHeader() == null)
                return false;
            // This null check has to come before the index test, which reads lines.Count and would
            // throw on a null list.
            if (GetLines() == null)
                return false;
            // With 3 lines, indexes 0, 1 and 2 pass and 3 or -1 fail; an empty list fails every
            // index.
            if (GetIndex() < 0 || GetIndex() >= GetLines().Count)
                return false;
            // Besides the null checks, a default Guid id also makes the statement invalid.
            if (GetId() == Guid.Empty)
                return false;
            if (GetOptions() == null)
                return false;
            if (GetContext() == null)
                return false;
            if (GetDebits() == null)
                return false;
            if (GetCredits() == null)
                return false;
            return true;
        }
    }
}
