/*
 * Copies one spreadsheet cell's text into a field of an economic item: a bank field on a legal
 * person's first bank account, address parts on every address of the item, e-mail, notes and
 * person names. Each class exposes a one-letter Id, a display Name whose setter discards the
 * value, a Type string and a static shared Instance. The import calls ParseToItem with the cell
 * text and the target item. Every ParseToItem here skips empty text, so a blank cell never clears
 * an existing value.
 */
namespace GALRIRIX.Economic.Subjects.Import
{
    using System;
    using Economic.Import;
    using Economic.Subjects.Mock;

    /// <summary>
    /// Writes the cell into BankInfo.KS of a legal person's first bank account, creating the
    /// account and its Bank when they are missing. Its Id 'E' differs from EmailFormat's 'e' only
    /// in case.
    /// </summary>
    public class KSFormat : ICellParser
    {
        #region ICellParser Members

        public string Name
        {
            get { return "К/C"; }
            // The setter discards the value, so Name keeps its fixed text whatever is assigned;
            // the other parsers follow the same pattern.
            set { }
        }

        public string Type
        {
            get { return typeof(LegalPerson).Name; }
        }

        public char Id
        {
            get { return 'E'; }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt == "") return;

            // Only items whose Type is not the mock NaturalPerson go on to the LegalPerson casts
            // below.
            if (em.Type == typeof(Economic.Subjects.Mock.NaturalPerson)) return;

            // With no account yet, a new one bound to this subject is created and added. Otherwise
            // only the account at index 0 is updated, so later accounts are never touched by this
            // column.
            if (((LegalPerson)em).BankAccounts.Count == 0)
            {
                var ba = new BankAccount((ISubject)em);
                // Bank is created only if the constructor left it null. An existing Bank object
                // and its other BankInfo fields are kept.
                if (ba.Bank == null)
                    ba.Bank = new Bank();
                ba.Bank.BankInfo.KS = nameNCKS(txt);
                ((LegalPerson)em).BankAccounts.Add(ba);
            }
            else
            {
                // The same null guard as for a new account, applied to the existing first account
                // before KS is set.
                if (((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank == null)
                    ((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank = new Bank();
                ((IBankAccount)((LegalPerson)em).BankAccounts[0]).Bank.BankInfo.KS = nameNCKS(txt);
            }
        }

        #endregion

        #region IEconomicFiled Members

        /// <summary>
        /// The class holds no instance fields, so sharing this one instance shares no parsing
        /// state.
        /// </summary>
        public static KSFormat Instance = new KSFormat();

        /// <summary>
        /// Returns the text unchanged unless it is a number written with an upper-case E exponent;
        /// that number is returned as an integer string. Example: "3.01E+5" passes hasExponent and
        /// becomes "301000". "30101810" and "3.01e+5" are returned as they are. If the conversion
        /// throws ArgumentException, the raw text is kept.
        /// </summary>
        private string nameNCKS(string Ks)
        {
            string result;
            if (hasExponent(Ks))
                try
                {
                    result = ForceIntregerString(Ks);
                }
                catch (ArgumentException)
                {
                    result = Ks;
                }
            else
                return Ks;
            return result;
        }

        /// <summary>
        /// NumberStyles.Any with the invariant culture accepts signs, surrounding spaces, a '.'
        /// decimal point and exponents. Only the success flag is used and the parsed value is
        /// dropped.
        /// </summary>
        private bool IsNumber(string value)
        {
            double number = 0;
            return double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out number);
        }

        /// <summary>
        /// True only when the text contains an upper-case E and also parses as a whole number
        /// string. Text such as a bank name that happens to contain E fails the IsNumber step.
        /// </summary>
        private bool hasExponent(string value)
        {
            if (value.IndexOf("E") == -1)
                return false;
            return IsNumber(value);
        }

        /// <summary>
        /// Commas become dots before parsing, so "3,01E+5" is read as 3.01E+5 and formatted with
        /// "0" as "301000". The "0" format rounds any remaining fraction to an integer. Text that
        /// still does not parse raises ArgumentException, which nameNCKS catches.
        /// </summary>
        private string ForceIntregerString(string value)
        {
            string exponentDot = value.Replace(",",".");
            double number = 0;
            if (double.TryParse(exponentDot, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out number))
                return number.ToString("0");
            else
                throw new ArgumentException("Расчётный счёт не является числом с экспонентой");
        }
        #endregion
    }

    public class AddressLineFormat : ICellParser
    {
        public const string _name = "Адрес в населённом пункте";

        public char Id
        {
            get { return 'a'; }
        }

        #region ICellParser Members

        public static AddressLineFormat Instance = new AddressLineFormat();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // The item must implement IFullAddressed even for empty text, because this cast comes
            // before the empty check.
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                // The foreach casts each element to IAddressWithoutProvince, and every address in
                // the list receives the same text.
                foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                    a.AddressLine = txt;
            }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class ProvinceFormat : ICellParser
    {
        public const string _name = "Регион";

        public char Id
        {
            get { return 'p'; }
        }

        #region ICellParser Members

        public static ProvinceFormat Instance = new ProvinceFormat();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                // Unlike the other address columns, each element here is cast to
                // IAddressWithCustomProvince, which is the type that exposes Province.
                foreach (OBVEVO.Common.CS.USettings.IAddressWithCustomProvince a in ParsersForColumnForm.GetAddress(ad))
                    a.Province = txt;
            }
        }

        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    /// <summary>
    /// Same pattern as AddressLineFormat, but it writes City; its Id 'c' is the lower-case twin of
    /// CityParser's 'C'.
    /// </summary>
    public class CityFormat : ICellParser
    {
        public const string _name = "Населенный пункт";

        public char Id
        {
            get { return 'c'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new CityFormat();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                    a.City = txt;
            }
        }
        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    /// <summary>
    /// Copies the cell text as is to ZipCode of every address. ZipCodeParser ('Z') extracts digits
    /// instead.
    /// </summary>
    public class ZipCodeFormat : ICellParser
    {
        public const string _name = "Индекс";

        public char Id
        {
            get { return 'z'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new ZipCodeFormat();

        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            var ad = (IFullAddressed)em;
            if (txt != "")
            {
                foreach (OBVEVO.Common.CS.USettings.IAddressWithoutProvince a in ParsersForColumnForm.GetAddress(ad))
                    a.ZipCode = txt;
            }
        }
        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class EmailFormat : ICellParser
    {
        #region ICellParser Members

        public static ICellParser Instance = new EmailFormat();

        public char Id
        {
            get { return 'e'; }
        }
        public string Name
        {
            get { return "Электронный адрес"; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // The item is used through ISubject, and a blank cell leaves the existing e-mail in
            // place.
            if (txt != "")
                (em as ISubject).Email = txt;
        }
        public string Type
        {
            get { return "Subject"; }
        }

        #endregion
    }

    public class NoteFormat : ICellParser
    {
        #region ICellParser Members

        public static ICellParser Instance = new NoteFormat();

        public char Id
        {
            get { return 'n'; }
        }
        public string Name
        {
            get { return "Примечания"; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // Appends instead of replacing. An empty Note takes the text as is; otherwise the old
            // note is trimmed and joined to the new text by a line holding "-". Example: Note
            // "first " and cell "second" give "first", newline, "-", newline, "second".
            if (txt != "")
                (em as ISubject).Note = (em as ISubject).Note == "" ? txt : $"{(em as ISubject).Note.Trim()}{Environment.NewLine}-{Environment.NewLine}{txt}";
        }
        public string Type
        {
            get { return "Subject"; }
        }
        #endregion
    }

    public class FirstNameFormat : ICellParser
    {
        public const string _name = "Имя";

        #region ICellParser Members

        public static ICellParser Instance = new FirstNameFormat();

        public char Id
        {
            get { return 'f'; }
        }
        public string Name
        {
            get { return _name; }
            set { }
        }

        public void ParseToItem(string txt, IEconomicItem em)
        {
            // IsNaturalPerson is a static flag read on each call. When it is set, the name goes to
            // the natural person itself; otherwise it goes to the Chief of the legal person. The
            // flag must therefore match the kind of items being imported.
            if (txt != "")
                if (ParsersForColumnForm.IsNaturalPerson)
                    ((INaturalPerson)em).FirstName = txt;
                else
                    ((IAdditionalDataLegalPerson)em).Chief.FirstName = txt;
        }
        public string Type
        {
            // Type follows the same static flag, so two reads can differ if the flag changes
            // between them.
            get { return ParsersForColumnForm.IsNaturalPerson ? typeof(Economic.Subjects.Mock.NaturalPerson).Name : typeof(Economic.Subjects.Mock.LegalPerson).Name; }
        }

        #endregion
    }

    public class MiddleNameFormat : ICellParser
    {
        public const string _name = "Отчество";

        public char Id
        {
            get { return 'm'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new MiddleNameFormat();

        public string Name
        {
            get { return _name; }
            set { }
        }

        /// <summary>
        /// Same flag-driven choice as FirstNameFormat, writing MiddleName.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
                if (ParsersForColumnForm.IsNaturalPerson)
                    ((INaturalPerson)em).MiddleName = txt;
                else
                    ((IAdditionalDataLegalPerson)em).Chief.MiddleName = txt;
        }
        public string Type
        {
            get { return ParsersForColumnForm.IsNaturalPerson ? typeof(Economic.Subjects.Mock.NaturalPerson).Name : typeof(Economic.Subjects.Mock.LegalPerson).Name; }
        }
        #endregion
    }

    public class LastNameFormat : ICellParser
    {
        public const string _name = "Фамилия";

        public char Id
        {
            get { return 'l'; }
        }

        #region ICellParser Members

        public static ICellParser Instance = new LastNameFormat();

        public string Name
        {
            get { return _name; }
            set { }
        }

        /// <summary>
        /// Same flag-driven choice as FirstNameFormat, writing LastName.
        /// </summary>
        public void ParseToItem(string txt, IEconomicItem em)
        {
            if (txt != "")
                if (ParsersForColumnForm.IsNaturalPerson)
                    ((INaturalPerson)em).LastName = txt;
                else
                    ((IAdditionalDataLegalPerson)em).Chief.LastName = txt;
        }
        public string Type
        {
            get { return ParsersForColumnForm.IsNaturalPerson ? typeof(Economic.Subjects.Mock.NaturalPerson).Name : typeof(Economic.Subjects.Mock.LegalPerson).Name; }
        }
        #endregion
    }
}
