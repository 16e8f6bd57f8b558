namespace App.Addressing
{
    using System;
    using System.Collections;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    using App.Adapters2;
    using App.Binding;
    using App.Forms3;
    using App.Grid;
    using App.Import2;
    using App.Lists;
    using App.Resources;
    using Contracts.Mapping;

    /// <summary>
    /// Поле "Распознать: Адрес полностью"
    /// </summary>
    public class FullAddressRecognizer : ITextDocument
    {
        /// <name>Распознать: Адрес полностью</name>
        public const string FullAddressRecognizeCaption = "Распознать: Адрес полностью";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'I'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.FullAddressRecognizeText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressGroupTitle(); }
        }

        /// <summary>
        /// Распознаёт индекс, регион, населённый пункт и адрес в нём.
        /// Если что-то из них не распознано, весь адрес записывается целиком.
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // Null or empty input returns before any recognizer runs, so nothing is written.
            if (string.IsNullOrEmpty(value))
            {
                return;
            }
            // Each recognizer searches the whole original value independently; order matters only
            // because the check below reads what they left on each item.
            new IndexRecognizer().Append(value, record);
            new RegionRecognizer().Append(value, record);
            new SettlementRecognizer().Append(value, record);
            new LocalityAddressRecognizer().Append(value, record);
            // The list is rebuilt after the recognizers ran so the check sees their writes.
            IList items = OptionsForm.BuildOptionList((IDetailOwner)record);
            if (items.Count > 0)
            {
                // Every selected item is checked and reset on its own.
                // If region, locality or in-locality address is missing, the partial parse is
                // discarded and the whole input goes into Title, so the address is never stored
                // half-split.
                foreach (IDetailItem item in items)
                {
                    if (string.IsNullOrEmpty(((IContentLink)item).Content) || string.IsNullOrEmpty(((INameFields)item).Category) || string.IsNullOrEmpty(((INameFields)item).Title))
                    {
                        ((IContentLink)item).Content = string.Empty;
                        ((INameFields)item).Category = string.Empty;
                        ((INameFields)item).Title = value;
                    }
                }
            }
        }

        /// <summary>
        /// Создаёт новое поле "Распознать: Адрес полностью"
        /// </summary>
        public FullAddressRecognizer()
        {
        }

        /// <summary>
        /// Статическое поле "Распознать: Адрес полностью"
        /// </summary>
        public static ITextDocument Instance = new FullAddressRecognizer();
    }

    /// <summary>
    /// Поле "Распознать: Адрес в населённом пункте"
    /// </summary>
    public class LocalityAddressRecognizer : ITextDocument
    {
        /// <name>Распознать: Адрес в населённом пункте</name>
        public const string LocalityAddressRecognizeCaption = "Распознать: Адрес в населённом пункте";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'A'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.LocalityAddressRecognizeText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressGroupTitle(); }
        }

        /// <summary>
        /// Распознаёт адрес в населённом пункте и записывает его в выбранные записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            IDetailOwner owner = (IDetailOwner)record;
            // Declared outside the try only for scope; it is not used after the catch.
            Match match = null;
            try
            {
                // Regex.Match throws ArgumentNullException (an ArgumentException) for a null
                // value, which the catch below turns into the pattern error message.
                match = PatternMatcher.MatchLocality(value);
                if (match.Success)
                {
                    // Leading and trailing commas and spaces are removed, so "  , ул. X ," becomes
                    // "ул. X".
                    string text = match.Value.Trim(new char[] { ',', ' ' });
                    // A match that trims down to the empty text writes nothing.
                    if (text != StringTable.EmptyText())
                    {
                        foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                        {
                            ((INameFields)item).Title = text;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                // A bad pattern or null input shows a message and leaves every item unchanged.
                MessageBox.Show(StringTable.PatternErrorMessage());
            }
        }

        /// <summary>
        /// Создаёт новое поле "Распознать: Адрес в населённом пункте"
        /// </summary>
        public LocalityAddressRecognizer()
        {
        }

        /// <summary>
        /// Статическое поле "Распознать: Адрес в населённом пункте"
        /// </summary>
        public static ITextDocument Instance = new LocalityAddressRecognizer();
    }

    /// <summary>
    /// Поле "Распознать: Регион"
    /// </summary>
    public class RegionRecognizer : ITextDocument
    {
        /// <name>Распознать: Регион</name>
        public const string RegionRecognizeCaption = "Распознать: Регион";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'P'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.RegionRecognizeText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressGroupTitle(); }
        }

        /// <summary>
        /// Распознаёт регион без индекса и записывает его в выбранные записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            IDetailOwner owner = (IDetailOwner)record;
            Match region = null;
            try
            {
                region = PatternMatcher.MatchRegion(value);
                // The index is searched only inside the region match, so an index elsewhere in the
                // input is not removed from the region.
                Match index = PatternMatcher.MatchIndex(region.Value);
                // On a failed region match, region.Value is empty, so the index search above ran
                // on an empty string harmlessly.
                if (region.Success)
                {
                    // Removes every occurrence of the matched index text, then trims commas and
                    // spaces.
                    string text = index.Success ? region.Value.Replace(index.Value, StringTable.EmptyText()).Trim(new char[] { ',', ' ' }) : region.Value.Trim(new char[] { ',', ' ' });
                    // A region that was only an index trims to the empty text and is not written.
                    if (text != StringTable.EmptyText())
                    {
                        foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                        {
                            ((IContentLink)item).Content = text;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                // A pattern error shows a message and leaves the items unchanged.
                MessageBox.Show(StringTable.PatternErrorMessage());
            }
        }

        /// <summary>
        /// Создаёт новое поле "Распознать: Регион"
        /// </summary>
        public RegionRecognizer()
        {
        }

        /// <summary>
        /// Статическое поле "Распознать: Регион"
        /// </summary>
        public static ITextDocument Instance = new RegionRecognizer();
    }

    /// <summary>
    /// Поле "Распознать: Нас. пункт"
    /// </summary>
    public class SettlementRecognizer : ITextDocument
    {
        /// <name>Распознать: Нас. пункт</name>
        public const string SettlementRecognizeCaption = "Распознать: Нас. пункт";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'C'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.SettlementRecognizeText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressGroupTitle(); }
        }

        /// <summary>
        /// Распознаёт населённый пункт без адреса в нём и записывает его в выбранные записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            IDetailOwner owner = (IDetailOwner)record;
            Match settlement = null;
            try
            {
                settlement = PatternMatcher.MatchSettlement(value);
                // The in-locality address is searched only within the settlement match, so it can
                // be removed from it.
                Match locality = PatternMatcher.MatchLocality(settlement.Value);
                if (settlement.Success)
                {
                    // Strips the street part from the settlement text so only the locality name
                    // remains, then trims commas and spaces.
                    string text = locality.Success ? settlement.Value.Replace(locality.Value, StringTable.EmptyText()).Trim(new char[] { ',', ' ' }) : settlement.Value.Trim(new char[] { ',', ' ' });
                    // If nothing remains after removal, categories are left unchanged.
                    if (text != StringTable.EmptyText())
                    {
                        foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                        {
                            ((INameFields)item).Category = text;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                // A pattern error shows a message and leaves the items unchanged.
                MessageBox.Show(StringTable.PatternErrorMessage());
            }
        }

        /// <summary>
        /// Создаёт новое поле "Распознать: Нас. пункт"
        /// </summary>
        public SettlementRecognizer()
        {
        }

        /// <summary>
        /// Статическое поле "Распознать: Нас. пункт"
        /// </summary>
        public static ITextDocument Instance = new SettlementRecognizer();
    }

    /// <summary>
    /// Поле "Распознать: Индекс"
    /// </summary>
    public class IndexRecognizer : ITextDocument
    {
        /// <name>Распознать: Индекс</name>
        public const string IndexRecognizeCaption = "Распознать: Индекс";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'Z'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.IndexRecognizeText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.AddressGroupTitle(); }
        }

        /// <summary>
        /// Распознаёт индекс и записывает его в выбранные записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            IDetailOwner owner = (IDetailOwner)record;
            Match match = null;
            try
            {
                match = PatternMatcher.MatchIndex(value);
                if (match.Success)
                {
                    // Trims surrounding commas and spaces from the matched index.
                    string text = match.Value.Trim(new char[] { ',', ' ' });
                    // A match that trims to the empty text writes nothing.
                    if (text != StringTable.EmptyText())
                    {
                        foreach (IDetailItem item in OptionsForm.BuildOptionList(owner))
                        {
                            ((INameFields)item).Code = text;
                        }
                    }
                }
            }
            catch (ArgumentException)
            {
                // A pattern error shows a message and leaves the items unchanged.
                MessageBox.Show(StringTable.PatternErrorMessage());
            }
        }

        /// <summary>
        /// Создаёт новое поле "Распознать: Индекс"
        /// </summary>
        public IndexRecognizer()
        {
        }

        /// <summary>
        /// Статическое поле "Распознать: Индекс"
        /// </summary>
        public static ITextDocument Instance = new IndexRecognizer();
    }

    /// <summary>
    /// Поле, распознающее три части значения и записывающее их в запись
    /// </summary>
    public class ThreePartRecognizer : ITextDocument
    {
        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'T'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.ThreePartRecognizeText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get { return StringTable.ContactGroupTitle(); }
        }

        /// <summary>
        /// Разбирает значение на три части и записывает каждую найденную часть в запись
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            Match match = null;
            try
            {
                // Groups 1 to 3 must exist in ThreePartPattern; a missing group yields an
                // unsuccessful Group and is skipped.
                match = Regex.Match(value, StringTable.ThreePartPattern());
                string part;
                // Each group is written only when it matched and is non-empty after trimming, so
                // an absent part never clears an existing value.
                if (match.Groups[1].Success)
                {
                    part = match.Groups[1].Value.Trim(new char[] { ',', ' ' });
                    if (part != StringTable.EmptyText())
                    {
                        ((IContactDetails)(IPersonDetails)record).Fax = part;
                    }
                }
                if (match.Groups[2].Success)
                {
                    part = match.Groups[2].Value.Trim(new char[] { ',', ' ' });
                    if (part != StringTable.EmptyText())
                    {
                        ((IContactDetails)(IPersonDetails)record).Email = part;
                    }
                }
                if (match.Groups[3].Success)
                {
                    part = match.Groups[3].Value.Trim(new char[] { ',', ' ' });
                    if (part != StringTable.EmptyText())
                    {
                        ((IContactDetails)(IPersonDetails)record).Phone = part;
                    }
                }
            }
            catch (ArgumentException)
            {
                // Only ArgumentException is caught; an invalid cast of the record still
                // propagates.
                MessageBox.Show(StringTable.PatternErrorMessage());
            }
        }

        /// <summary>
        /// Создаёт новое поле
        /// </summary>
        public ThreePartRecognizer()
        {
        }

        /// <summary>
        /// Статическое поле
        /// </summary>
        public static ITextDocument Instance = new ThreePartRecognizer();
    }
}
