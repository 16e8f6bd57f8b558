/*
 * Builds the field-by-field merge table for two subject records and their merged result, choosing
 * which fields appear from the kind of the first record. SubjectMergeTable passes Old, New, Merged
 * and the specifier array from SubjectFieldSpecifiers.GetFieldSpecifier(Old) to its ObjectValues
 * base, and MergedResult returns the merged object typed as ISubject. SubjectFieldSpecifiers keeps
 * four static arrays, built once when the type is first used and shared by every table.
 * GetFieldSpecifier picks one of them from the global SubjectUtil.isFullAddressed flag and from
 * whether the subject's Type is a legal person. Only Old is inspected, so the set chosen for Old
 * is also the one passed along with New and Merged.
 */
using System;
using GALRIRIX.Merger;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Merger
{
    ///<summary>
    ///Класс объединения объекта ISubject.
    ///</summary>
    public class SubjectMergeTable : ObjectValues
    {
        /// <summary>
        /// Конструктор.
        /// </summary>
        public SubjectMergeTable(ISubject Old, ISubject New, ISubject Merged)
            : base(Old,New,Merged,SubjectFieldSpecifiers.GetFieldSpecifier(Old))
        {
        }

        ///<summary>
        ///Полученный объект.
        ///</summary>
        public ISubject MergedResult
        {
            // Reading this property does no work of its own: it neither computes nor copies
            // anything, and only gives back the merged value under the ISubject interface.
            get
            {
                // The cast throws InvalidCastException when the inherited merged value is of some
                // other type. A null value passes the cast and is returned as null.
                return (ISubject)m_Merged;
            }
        }
    }

    ///<summary>
    ///Наборы описаний полей для объединения субъектов.
    ///</summary>
    internal class SubjectFieldSpecifiers
    {
        /// <summary>
        /// Field set for legal persons when the full-address flag is off. It holds the four record
        /// fields and INN, then eight PropertySubTypeFieldSpecifier rows with a dotted first
        /// argument and "Subjects" as the third, 13 rows in all. FormatTextBox takes Length,
        /// ReadOnly and ValidateFunc in that order. So FormatTextBox(11, false,
        /// ControlFormatFunction.OKATO) carries Length 11, ReadOnly false and the OKATO validator,
        /// and the Orgn row carries Length 15 with no validator. The OKVED, OKOPF, OKFS and
        /// OrganisationCode rows pass null instead of a FormatTextBox. This set has no address
        /// rows.
        /// </summary>
        static IFieldSpecifier[] main = new IFieldSpecifier[] {
            new FieldSpecifier("Записи", "Наименование подразделения", "Name"),
            new FieldSpecifier("Записи", "Состояние подразделения", "Status"),
            new FieldSpecifier("Записи", "Примечание", "Note"),
            new FieldSpecifier("Записи", "Псевдоним", "Alias"),
            new FieldSpecifier("Записи", "ИНН", "INN"),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKPO", "ОКПО", "Subjects",
                new FormatTextBox(20, false, ControlFormatFunction.OKPO)),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKATO", "ОКАТО", "Subjects",
                new FormatTextBox(11, false, ControlFormatFunction.OKATO)),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKVED", "ОКВЭД", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKOPF", "ОКОПФ", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKFS", "ОКФС", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OrganisationCode", "Код регистрирующего органа", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OrganisationCode.OrganisationUnitCode", "Код подотдела регистрирующего органа", "Subjects",
                new FormatTextBox(3, false, ControlFormatFunction.Organisation)),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.Orgn", "ОРГН", "Subjects",
                new FormatTextBox(15, false, null))
        };
        /// <summary>
        /// Field set for non-legal subjects when the full-address flag is off. It holds the record
        /// fields, four person-name rows, INN under its own group, 16 rows through
        /// IFullAddressed.RealAddress, 17 information rows and 16 rows through
        /// IPostAddressed.Address, 58 in all. Each address row wraps a plain FieldSpecifier in a
        /// child specifier whose GetChild casts the subject, so GetChild throws
        /// InvalidCastException unless the subject implements the matching interface. The
        /// record-name row and the ФИО row both pass "Name" as the property. The three
        /// SimpleDateTimeFieldSpecifier rows store text through DateTime.Parse, so text that cannot
        /// be parsed throws FormatException on set.
        /// </summary>
        static IFieldSpecifier[] person = new IFieldSpecifier[] {
            new FieldSpecifier("Записи", "Наименование подразделения", "Name"),
            new FieldSpecifier("Записи", "Состояние подразделения", "Status"),
            new FieldSpecifier("Записи", "Примечание", "Note"),
            new FieldSpecifier("Записи", "Псевдоним", "Alias"),
            new FieldSpecifier("Персоны", "Фамилия", "LastName"),
            new FieldSpecifier("Персоны", "Имя", "FirstName"),
            new FieldSpecifier("Персоны", "Отчество", "Patronymic"),
            new FieldSpecifier("Персоны", "ФИО", "Name"),
            new FieldSpecifier("ИНН", "ИНН", "INN"),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Текст адреса", "Text")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Тип страны", "CountryTypeCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Страна", "Country")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Индекс", "PostIndex")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Почтовый адрес", "PostInfo")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код области", "TerritoryCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Адрес области", "Territory")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код района", "RegionCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Район", "Region")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код города", "CityCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Город", "City")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код населенного пункта", "StreetCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Населенный пункт", "Street")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Номер дома", "HouseNumber")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Номер корпуса", "BuildingNumber")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Номер квартиры", "FlatNumber")),
            new FieldSpecifier("Информация", "Дата рождения (строка)", "BirthDateRaw"),
            new FieldSpecifier("Информация", "Место рождения", "BirthPlace"),
            new FieldSpecifier("Информация", "ОКСМ", "OKSM"),            
            new FieldSpecifier("Информация", "Гражданство", "Сitizenship"),
            new FieldSpecifier("Информация", "Пол", "Sex"),
            new FieldSpecifier("Информация", "Примечание", "Coment"),
            new FieldSpecifier("Информация", "Тип документа", "TypeReg"),
            new FieldSpecifier("Информация", "Вид документа", "Kind"),
            new SimpleDateTimeFieldSpecifier("Информация", "Дата РЕГ.ДОКУМ.", "DateReg"),
            new FieldSpecifier("Информация", "Время (строка)", "TimeReg"),
            new FieldSpecifier("Информация", "Статус физического лица, дела, обязательства.", "Variant"),
            new SimpleDateTimeFieldSpecifier("Информация", "Дата смерти (строка)", "DateRefusalRaw"),
            new SimpleDateTimeFieldSpecifier("Информация", "Дата внесения в ЕГРИП (строка)", "DateEGRIPRaw"),
            new FieldSpecifier("Информация", "Регистрационный номер из ОКОГУ", "RegNumOKOGU"),
            new FieldSpecifier("Информация", "Регистрационный номер из ЕГРИП", "RegNumEGRIP"),
            new FieldSpecifier("Информация", "Код субъекта РФ регистрации ИП", "SubjectOGRI"),
            new FieldSpecifier("Информация", "Код регистрирующего органа ИП", "OwnerOGRI"),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Текст адреса","Text")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Тип страны","CountryTypeCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Страна","Country")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Индекс","PostIndex")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Почтовый адрес","PostInfo")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код области","TerritoryCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Адрес области","Territory")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код района","RegionCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Район","Region")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код города","CityCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Город","City")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код населенного пункта","StreetCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Населенный пункт","Street")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер дома","HouseNumber")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер корпуса","BuildingNumber")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер квартиры","FlatNumber"))
        };
        /// <summary>
        /// Field set for non-legal subjects when the full-address flag is on. It repeats the 58
        /// rows of person in the same order and adds 16 rows through IFullAddressed.LegalAddress,
        /// 74 in all. The real, postal and legal blocks each repeat the same 16 inner
        /// FieldSpecifier descriptions, Text through FlatNumber. They differ only in the wrapper,
        /// whose GetChild decides which address object the inner specifier works on. Every block
        /// uses "Адрес" both as the wrapper's name and as the inner group name.
        /// </summary>
        static IFieldSpecifier[] fullperson = new IFieldSpecifier[]
        {
            new FieldSpecifier("Записи", "Наименование подразделения", "Name"),
            new FieldSpecifier("Записи", "Состояние подразделения", "Status"),
            new FieldSpecifier("Записи", "Примечание", "Note"),
            new FieldSpecifier("Записи", "Псевдоним", "Alias"),
            new FieldSpecifier("Персоны", "Фамилия", "LastName"),
            new FieldSpecifier("Персоны", "Имя", "FirstName"),
            new FieldSpecifier("Персоны", "Отчество", "Patronymic"),
            new FieldSpecifier("Персоны", "ФИО", "Name"),
            new FieldSpecifier("ИНН", "ИНН", "INN"),

            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Текст адреса", "Text")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Тип страны", "CountryTypeCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Страна", "Country")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Индекс", "PostIndex")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Почтовый адрес", "PostInfo")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код области", "TerritoryCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Адрес области", "Territory")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код района", "RegionCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Район", "Region")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код города", "CityCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Город", "City")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Код населенного пункта", "StreetCode")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Населенный пункт", "Street")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Номер дома", "HouseNumber")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Номер корпуса", "BuildingNumber")),
            new AddressRealFieldSpecifier(new FieldSpecifier("Адрес", "Номер квартиры", "FlatNumber")),
            new FieldSpecifier("Информация", "Дата рождения (строка)", "BirthDateRaw"),
            new FieldSpecifier("Информация", "Место рождения", "BirthPlace"),
            new FieldSpecifier("Информация", "ОКСМ", "OKSM"),            
            new FieldSpecifier("Информация", "Гражданство", "Сitizenship"),
            new FieldSpecifier("Информация", "Пол", "Sex"),
            new FieldSpecifier("Информация", "Примечание", "Coment"),
            new FieldSpecifier("Информация", "Тип документа", "TypeReg"),
            new FieldSpecifier("Информация", "Вид документа", "Kind"),
            new SimpleDateTimeFieldSpecifier("Информация", "Дата РЕГ.ДОКУМ.", "DateReg"),
            new FieldSpecifier("Информация", "Время (строка)", "TimeReg"),
            new FieldSpecifier("Информация", "Статус физического лица, дела, обязательства.", "Variant"),
            new SimpleDateTimeFieldSpecifier("Информация", "Дата смерти (строка)", "DateRefusalRaw"),
            new SimpleDateTimeFieldSpecifier("Информация", "Дата внесения в ЕГРИП (строка)", "DateEGRIPRaw"),
            new FieldSpecifier("Информация", "Регистрационный номер из ОКОГУ", "RegNumOKOGU"),
            new FieldSpecifier("Информация", "Регистрационный номер из ЕГРИП", "RegNumEGRIP"),
            new FieldSpecifier("Информация", "Код субъекта РФ регистрации ИП", "SubjectOGRI"),
            new FieldSpecifier("Информация", "Код регистрирующего органа ИП", "OwnerOGRI"),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Текст адреса","Text")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Тип страны","CountryTypeCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Страна","Country")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Индекс","PostIndex")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Почтовый адрес","PostInfo")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код области","TerritoryCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Адрес области","Territory")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код района","RegionCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Район","Region")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код города","CityCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Город","City")),

            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код населенного пункта","StreetCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Населенный пункт","Street")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер дома","HouseNumber")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер корпуса","BuildingNumber")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер квартиры","FlatNumber")),

            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Текст адреса","Text")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Тип страны","CountryTypeCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Страна","Country")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Индекс","PostIndex")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Почтовый адрес","PostInfo")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код области","TerritoryCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Адрес области","Territory")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код района","RegionCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Район","Region")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код города","CityCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Город","City")),
            
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код населенного пункта","StreetCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Населенный пункт","Street")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Номер дома","HouseNumber")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Номер корпуса","BuildingNumber")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Номер квартиры","FlatNumber"))
        };

        /// <summary>
        /// Field set for legal persons when the full-address flag is on. It holds the 13 rows of
        /// main in the same order, then 16 postal rows through IPostAddressed.Address and 16 legal
        /// rows through IFullAddressed.LegalAddress, 45 in all. Unlike fullperson, it has no
        /// RealAddress block and no person-name or information rows. Its FormatTextBox objects are
        /// built separately with the same arguments as those in main, so the two sets share no
        /// specifier or format instance.
        /// </summary>
        static IFieldSpecifier[] fulll = new IFieldSpecifier[] {
            new FieldSpecifier("Записи", "Наименование подразделения", "Name"),
            new FieldSpecifier("Записи", "Состояние подразделения", "Status"),
            new FieldSpecifier("Записи", "Примечание", "Note"),
            new FieldSpecifier("Записи", "Псевдоним", "Alias"),
            new FieldSpecifier("ИНН", "ИНН", "INN"),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKPO", "ОКПО", "Subjects",
                new FormatTextBox(20, false, ControlFormatFunction.OKPO)),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKATO", "ОКАТО", "Subjects",
                new FormatTextBox(11, false, ControlFormatFunction.OKATO)),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKVED", "ОКВЭД", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKOPF", "ОКОПФ", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OKFS", "ОКФС", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OrganisationCode", "Код регистрирующего органа", "Subjects", null),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.OrganisationCode.OrganisationUnitCode", "Код подотдела регистрирующего органа", "Subjects",
                new FormatTextBox(3, false, ControlFormatFunction.Organisation)),
            new PropertySubTypeFieldSpecifier("ИНН.Значимые.Orgn", "ОРГН", "Subjects",
                new FormatTextBox(15, false, null)),

            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Текст адреса","Text")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Тип страны","CountryTypeCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Страна","Country")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Индекс","PostIndex")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Почтовый адрес","PostInfo")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код области","TerritoryCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Адрес области","Territory")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код района","RegionCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Район","Region")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код города","CityCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Город","City")),

            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Код населенного пункта","StreetCode")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Населенный пункт","Street")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер дома","HouseNumber")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер корпуса","BuildingNumber")),
            new AddressFieldSpecifier(new FieldSpecifier("Адрес","Номер квартиры","FlatNumber")),

            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Текст адреса","Text")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Тип страны","CountryTypeCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Страна","Country")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Индекс","PostIndex")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Почтовый адрес","PostInfo")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код области","TerritoryCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Адрес области","Territory")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код района","RegionCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Район","Region")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код города","CityCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Город","City")),

            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Код населенного пункта","StreetCode")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Населенный пункт","Street")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Номер дома","HouseNumber")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Номер корпуса","BuildingNumber")),
            new AddressLegalFieldSpecifier(new FieldSpecifier("Адрес","Номер квартиры","FlatNumber"))
        };

        ///<summary>
        ///Возвращает набор описаний полей в зависимости от вида субъекта.
        ///</summary>
        public static IFieldSpecifier[] GetFieldSpecifier(ISubject s)
        {
            // The flag is tested before the subject kind, so it alone decides between the two
            // larger address sets and the two smaller ones. The kind comes from
            // IEconomicItem.Type. IsAssignableFrom is true when that Type is ILegalPerson or
            // implements it, and false when Type is null, which leads to a person set. A subject
            // that is not an IEconomicItem makes the cast throw InvalidCastException, and a null
            // subject throws NullReferenceException when Type is read. Example: with the flag off
            // and a Type that implements ILegalPerson, this block is skipped, the second test
            // fails and main is returned.
            if (SubjectUtil.isFullAddressed)
            {
                // Flag on and the Type is not a legal person, so fullperson is returned. Its
                // real-address and legal-address rows need the subject to implement
                // IFullAddressed.
                if (!typeof(ILegalPerson).IsAssignableFrom(((IEconomicItem)s).Type))
                    return fullperson;
                // Flag on and a legal person, so fulll is returned, adding postal and legal
                // address rows to the rows of main.
                return fulll;
            }
            // Reached only with the flag off, since the block above returns for every subject when
            // the flag is on. The same type test then chooses between person and main.
            if (!typeof(ILegalPerson).IsAssignableFrom(((IEconomicItem)s).Type))
                return person;
            // Flag off and a legal person, so main is returned, the smallest set and the only one
            // with no address rows. The static array itself is returned, not a copy, so a change a
            // caller makes to its elements is seen by every later table.
            return main;
        }
    }
}
