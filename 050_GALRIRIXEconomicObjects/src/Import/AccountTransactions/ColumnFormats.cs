/*
 * Cell parsers for importing account transactions from table columns. Each parser class ties a
 * one-character id, a Russian column title and an output type to one property of the target item,
 * and writes the parsed text, number or date into it. Predefined is a singleton created on first
 * use. It lists the usual parser types and turns an id into a parser. CustomFieldFormat adds a
 * named custom field to items that carry custom fields. OutType holds the names of the output
 * types the parsers are tagged with.
 */
using System;

using OBVEVO.Data;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class Predefined : PredefinedBase
    {
        /// <summary>
        /// Created on the first read of Instance and reused by every later read, including every
        /// ColumnFormat lookup.
        /// </summary>
        static Predefined instance = null;
        public static new Predefined Instance
        {
            get
            {
                if (instance == null) instance = new Predefined();
                return instance;
            }
        }

        /// <summary>
        /// Id 'G' yields a new CustomFieldFormat on each call rather than a shared entry. Any other
        /// id is looked up in TableParsers.HashParsers.
        /// </summary>
        public override ICellParser FindParserById(char id)
        {
            return id != 'G' ? TableParsers.HashParsers[id] : (new CustomFieldFormat());
        }

        /// <summary>
        /// A new array is built on each read. The thirteen types include the three amount parsers:
        /// Income, Outcome and the signed IncomeOutcome.
        /// </summary>
        protected override Type[] TypesUsualParsers
        {
            get
            {
                return new Type[] {
                    typeof(DateDocumentFormat),
                    typeof(NumberFormat),
                    typeof(TypeDocumentFormat),
                    typeof(ContactFormat),
                    typeof(DateTransactionFormat),
                    typeof(AccountFormat),
                    typeof(IncomeFormat),
                    typeof(OutcomeFormat),
                    typeof(IncomeOutcomeFormat),
                    typeof(CategoryFormat),
                    typeof(SubCategoryFormat),
                    typeof(BasePaymentFormat),
                    typeof(NoteFormat)
                };
            }
        }

        public Predefined() { }
    }

     #region Типы создаваемых объектов

    /// <summary>
    /// IncomeFormat and OutcomeFormat are tagged Income and Outcome. Every other parser here is
    /// tagged AccountTransaction.
    /// </summary>
    public class OutType : OutTypeBase
    {
        public const string AccountTransaction = "AccountTransaction";
        public const string Income = "Income";
        public const string Outcome = "Outcome";

        #endregion
    }

    #region  Форматы столбцов

    public class CustomFieldFormat : CustomFieldFormatBase
    {
        public CustomFieldFormat() { }

        public CustomFieldFormat(string name)
            : base(name)
        {
            _name = name;
        }

        /// <summary>
        /// Items without ICustomFields are left untouched. If a field with this name already
        /// exists, the method returns without changing it, so the first value wins. For example,
        /// two columns named "X" holding "a" and "b" leave only X = "a".
        /// </summary>
        public override void ParseToItem(string txt, IEconomicItem em)
        {
            ICustomFields t = em as ICustomFields;
            if (t != null)
            {
                foreach (ICustomField s in t.CustomFields)
                {
                    if (s.Name == _name)
                    {
                        return;
                    }
                }
                t.CustomFields.Add(new CustomField(_name, txt.Trim()));
            }
        }
    }

    public class NoteFormat : TextParser
    {
        public NoteFormat() : base('n', "Примечания", OutType.AccountTransaction) { }
        /// <summary>
        /// An empty note takes the cell text as is. Otherwise the old note is trimmed and joined to
        /// the text by a line holding "-". For example, Note "abc " and text "def" give
        /// "abc\r\n-\r\ndef".
        /// </summary>
        protected override void ApplyValue(string txt, IEconomicItem em) { ((INoteable)em).Note = (((INoteable)em).Note == "") ? txt : string.Format("{0}\r\n-\r\n{1}", ((INoteable)em).Note.Trim(), txt); }
    }

    public class ContactFormat : TextParser
    {
        public ContactFormat() : base('c', "Контрагент", OutType.AccountTransaction) { }
        /// <summary>
        /// The cell text is stored in Contact unchanged.
        /// </summary>
        protected override void ApplyValue(string txt, IEconomicItem em) { ((IAccountTransaction)em).Contact = txt; }
    }

    public class TypeDocumentFormat : TextParser
    {
        public TypeDocumentFormat() : base('t', "Тип документа", OutType.AccountTransaction) { }
        protected override void ApplyValue(string txt, IEconomicItem em) { ((IAccountTransaction)em).DocumentType = txt; }
    }

    public class NumberFormat : TextParser
    {
        public NumberFormat() : base('a', "Номер документа", OutType.AccountTransaction) { }
        protected override void ApplyValue(string txt, IEconomicItem em) { ((IAccountTransaction)em).DoumentNumber = txt; }
    }

    public class AccountFormat : TextParser
    {
        public AccountFormat() : base('s', "Учётная группа", OutType.AccountTransaction) { }
        /// <summary>
        /// Null or empty text clears Account. Any other text is wrapped in a UIParameter named
        /// after it.
        /// </summary>
        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            if (string.IsNullOrEmpty(txt)) ((IAccountTransaction)em).Account = null;
            else ((IAccountTransaction)em).Account = new GALRIRIX.Economic.Import.UIParameter(txt);
        }
    }

    public class IncomeFormat : DoubleParser
    {
        /// <summary>
        /// Writes Amount as parsed, with no sign change.
        /// </summary>
        public IncomeFormat() : base('i', "Доход", OutType.Income) { }
        protected override void ApplyValue(double value, IEconomicItem em) { ((IAccountTransaction)em).Amount = value; }
        /// <summary>
        /// True when TryParse accepts the text. The parsed value is discarded, so the item is not
        /// changed.
        /// </summary>
        public bool IsValid(string txt)
        {
            double ctrlValue;
            return this.TryParse(txt, out ctrlValue);
        }
    }

    public class OutcomeFormat : DoubleParser
    {
        public OutcomeFormat() : base('o', "Расход", OutType.Outcome) { }
        protected override void ApplyValue(double value, IEconomicItem em) { ((IAccountTransaction)em).Amount = value; }
        /// <summary>
        /// Same check as IncomeFormat.IsValid, with this parser's TryParse.
        /// </summary>
        public bool IsValid(string txt)
        {
            double ctrlValue;
            return this.TryParse(txt, out ctrlValue);
        }
    }

    public class IncomeOutcomeFormat : DoubleParser
    {
        public IncomeOutcomeFormat() : base('j', "Доход/Расход", OutType.AccountTransaction) { }
        /// <summary>
        /// The sign is dropped here, and IsOutcome reports it separately. For example, "-150"
        /// stores Amount 150 and IsOutcome returns true; "150" stores 150 and returns false.
        /// </summary>
        protected override void ApplyValue(double value, IEconomicItem em) { ((IAccountTransaction)em).Amount = Math.Abs(value); }
        public bool IsOutcome(string txt)
        {
            double ctrlValue;
            // Text that does not parse counts as not an outcome.
            if (this.TryParse(txt, out ctrlValue)) return ctrlValue < 0;
            return false;
        }
    }

    public class DateTransactionFormat : DateParser
    {
        public DateTransactionFormat() : base('d', "Дата операции", OutType.AccountTransaction) { }
        /// <summary>
        /// Stores the parsed date in DateTransaction, while DateDocumentFormat below fills
        /// DateDocument from its own column.
        /// </summary>
        protected override void ApplyValue(DateTime value, IEconomicItem em) { ((IAccountTransaction)em).DateTransaction = value; }
    }

    public class DateDocumentFormat : DateParser
    {
        public DateDocumentFormat() : base('f', "Дата документа", OutType.AccountTransaction) { }
        protected override void ApplyValue(DateTime value, IEconomicItem em) { ((IAccountTransaction)em).DateDocument = value; }
    }

    public class CategoryFormat : TextParser
    {
        public CategoryFormat() : base('b', "Категория операции", OutType.AccountTransaction) { }
        protected override void ApplyValue(string txt, IEconomicItem em) { ((IAccountTransaction)em).Category = txt; }
    }

    public class SubCategoryFormat : TextParser
    {
        public SubCategoryFormat() : base('m', "Подкатегория операции", OutType.AccountTransaction) { }
        /// <summary>
        /// Category and SubCategory come from separate columns with ids 'b' and 'm'.
        /// </summary>
        protected override void ApplyValue(string txt, IEconomicItem em) { ((IAccountTransaction)em).SubCategory = txt; }
    }

    public class BasePaymentFormat : TextParser
    {
        public BasePaymentFormat() : base('v', "Основание платежа", OutType.AccountTransaction) { }
        protected override void ApplyValue(string txt, IEconomicItem em) { ((IAccountTransaction)em).BasePayment = txt; }
    }

    #endregion
}
