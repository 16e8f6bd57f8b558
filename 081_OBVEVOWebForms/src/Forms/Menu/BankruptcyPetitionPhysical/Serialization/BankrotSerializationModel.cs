/*
 * Holds a physical-person debtor's bankruptcy data as public fields: the profile, an inventory of
 * assets, creditor and debtor obligations, a shared list of contacts and a version marker.
 * Constructors pre-fill most nested objects and lists, so a new DataBankrot can be filled by plain
 * assignment and Add calls. Obligation entries refer to a contact only through a string id, and
 * amounts and dates are kept as strings. ArbitrTransformer turns a DataBankrot into ArbitrData. It
 * reuses the profile and the payment and non-monetary lists as they are, and regroups monetary
 * entries under the contacts whose id matches them.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// Данные банкротства должника физического лица
    /// </summary>
    public class DataBankrot
    {
        /// <summary>
        /// Главная информация
        /// </summary>
        public Main Main;

        /// <summary>
        /// Информация о имуществе
        /// </summary>
        public Inventory Inventory;

        /// <summary>
        /// Информация о Кредиторах
        /// </summary>
        public Creditors Creditors;

        /// <summary>            
        /// Информация о должниках
        /// </summary>
        public Debtors Debtors;

        /// <summary>
        /// Список контрагентов
        /// </summary>
        public IList<Contact> Contacts;

        /// <summary>
        /// Доп. информация о структуре
        /// </summary>
        public InfoJson Info;

        /// <summary>
        /// The Main, Inventory, Creditors and Debtors constructors leave their Profile or Data
        /// field null, so each one is filled in here right after its parent is created. Code that
        /// builds those types without going through DataBankrot must set them too. Otherwise
        /// ArbitrTransformer throws a NullReferenceException when it reads Creditors.Data or
        /// Debtors.Data.
        /// </summary>
        public DataBankrot()
        {
            Main = new Main();
            Main.Profile = new Profile();

            Inventory = new Inventory();
            Inventory.Data = new InventoryData();

            Creditors = new Creditors();
            Creditors.Data = new CreditorsData();

            Debtors = new Debtors();
            Debtors.Data = new DebtorsData();

            Contacts = new List<Contact>();

            Info = new InfoJson();
            // Every DataBankrot built through this constructor carries version "1.1". No other
            // shown code assigns Info.version.
            Info.version = "1.1";
        }
    }

    /// <summary>
    /// Данные структуры файла banrkof.json (иньормация о версии структуры файла)
    /// </summary>
    public class InfoJson
    {
        /// <summary>
        /// A plain string, not a number, so it can only be compared as text.
        /// </summary>
        public string version;
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{

    /// <summary>
    /// Информация о кредиторах
    /// </summary>
    public class Creditors
    {
        /// <summary>
        /// Структура информации о кредиторах
        /// </summary>
        public CreditorsData Data;
    }

    /// <summary>
    /// Тело информации о кредиторах
    /// </summary>
    public class CreditorsData
    {
        /// <summary>
        /// Денежные обязательства  
        /// </summary>
        public IList<CreditorsMonetary> Monetary;
        /// <summary>
        /// Обязательные платежи
        /// </summary>
        public IList<CreditorsPayments> Payments;
        /// <summary>
        /// Неденежные обязательства
        /// </summary> 
        public IList<CreditorsNonMonetary> NonMonetary;

        /// <summary>
        /// All three lists start empty rather than null, so entries can be added directly.
        /// ArbitrTransformer can then run Where over Monetary and pass Payments and NonMonetary on
        /// without null checks.
        /// </summary>
        public CreditorsData()
        {
            Monetary = new List<CreditorsMonetary>();
            Payments = new List<CreditorsPayments>();
            NonMonetary = new List<CreditorsNonMonetary>();
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// Информация по должникам для банкрота
    /// </summary>
    public class Debtors
    {
        /// <summary>
        /// Структура информации о должниках
        /// </summary>
        public DebtorsData Data;
    }

    /// <summary>
    /// Тело информации о должниках
    /// </summary>
    public class DebtorsData
    {
        /// <summary>
        /// Денежные обязательства 
        /// </summary>
        public IList<DebtorsMonetary> Monetary;
        /// <summary>
        /// Обязательные платежи
        /// </summary>
        public IList<DebtorsPayments> Payments;
        /// <summary>
        /// Неденежные обязательства
        /// </summary> 
        public IList<DebtorsNonMonetary> NonMonetary;

        /// <summary>
        /// Same as for creditors: the three lists start empty so the debtors transform can query
        /// and forward them even when nothing was entered.
        /// </summary>
        public DebtorsData()
        {
            Monetary = new List<DebtorsMonetary>();
            Payments = new List<DebtorsPayments>();
            NonMonetary = new List<DebtorsNonMonetary>();
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// Информация о контрагенте (кредитор или должник)
    /// </summary>
    public class Contact
    {
        /// <summary>
        /// Адрес
        /// </summary>
        public Address address;
        /// <summary>
        /// Идентификатор
        /// </summary>
        public string id;
        /// <summary>
        /// Наименование
        /// </summary>
        public string name;
        /// <summary>
        /// Тип
        /// </summary>
        public string type;
        /// <summary>
        /// ИНН
        /// </summary>
        public string inn;
        /// <summary>
        /// Договор
        /// </summary>
        public string agreement;

        /// <summary>
        /// Тип
        /// </summary>
        public string type_contact;

        /// <summary>
        /// A new contact defaults to type "organization" and type_contact "creditor", and all its
        /// text fields are empty. ArbitrTransformer never reads type_contact: it places a contact
        /// in the creditor or debtor section only by matching its id against obligation entries.
        /// </summary>
        public Contact()
        {
            address = new Address();
            id = string.Empty;
            name = string.Empty;
            type = "organization";
            inn = string.Empty;
            agreement = string.Empty;
            type_contact = "creditor";
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// Информация по кредитам
    /// </summary> 
    public class CreditorsMonetary
    {
        /// <summary>
        /// Matched against Contact.id with the string == operator, which is an ordinal,
        /// case-sensitive comparison. The same GUID written in upper case in one place and lower
        /// case in the other will not match.
        /// </summary>
        public string creditor_id;
        public string content_obligation;
        public Boolean business;
        public string occurrence_agreement;
        public string occurrence_date;
        public string occurrence_number;
        /// <summary>
        /// Amounts are stored as raw text and are not parsed or checked anywhere in this file, so
        /// "1000,50" and "1000.50" are both kept unchanged.
        /// </summary>
        public string liabilities_total;
        public string liabilities_debt;
        public string fines;
        public string description;
        /// <summary>
        /// The constructor fixes group to "0" for monetary creditor entries, against "1" for
        /// payments and "2" for non-monetary ones. The value tells which creditor list an entry
        /// belongs to.
        /// </summary>
        public string group;

        /// <summary>
        /// Every string starts empty except group and creditor_id, which holds the text form of
        /// Guid.Empty until a real contact id is assigned.
        /// </summary>
        public CreditorsMonetary()
        {
            group = "0";
            creditor_id = Guid.Empty.ToString();
            occurrence_number = string.Empty;
            occurrence_date = string.Empty;
            occurrence_agreement = string.Empty;
            business = false;
            content_obligation = string.Empty;
            description = string.Empty;
            fines = string.Empty;
            liabilities_debt = string.Empty;
            liabilities_total = string.Empty;
        }
    }

    /// <summary>
    /// Информация по займам
    /// </summary> 
    public class DebtorsMonetary
    {

        /// <summary>
        /// Compared with Contact.id in TransformDebitors in the same ordinal, case-sensitive way as
        /// creditor_id.
        /// </summary>
        public string debtor_id;
        public string content_obligation;
        public Boolean business;
        public string occurrence_agreement;
        public string occurrence_date;
        public string occurrence_number;
        public string liabilities_total;
        public string liabilities_debt;
        public string fines;
        public string description;
        public string group;

        /// <summary>
        /// Mirrors CreditorsMonetary: group "0", debtor_id set to the text form of Guid.Empty, and
        /// empty strings everywhere else.
        /// </summary>
        public DebtorsMonetary()
        {
            group = "0";
            debtor_id = Guid.Empty.ToString();
            occurrence_number = string.Empty;
            occurrence_date = string.Empty;
            occurrence_agreement = string.Empty;
            business = false;
            content_obligation = string.Empty;
            description = string.Empty;
            fines = string.Empty;
            liabilities_debt = string.Empty;
            liabilities_total = string.Empty;
        }

    }

    /// <summary>
    /// Неденежные обязательства перед кредиторами
    /// </summary>
    public class CreditorsNonMonetary
    {
        /// <summary>
        /// The non-monetary entry has no amount fields, only the obligation's content, its origin
        /// and a description.
        /// </summary>
        public string creditor_id;
        public string content_obligation;
        public Boolean business;
        public string occurrence_agreement;
        public string occurrence_date;
        public string occurrence_number;
        public string description;
        public string group;

        /// <summary>
        /// Group "2" marks a non-monetary creditor entry. ArbitrTransformer passes the whole list
        /// through without looking up a contact for it.
        /// </summary>
        public CreditorsNonMonetary()
        {
            group = "2";
            creditor_id = Guid.Empty.ToString();
            occurrence_number = string.Empty;
            occurrence_date = string.Empty;
            occurrence_agreement = string.Empty;
            business = false;
            content_obligation = string.Empty;
            description = string.Empty;
        }
    }

    /// <summary>
    /// Информация о платежах
    /// </summary> 
    public class CreditorsPayments
    {
        /// <summary>
        /// A mandatory-payment entry stores arrears and fines as text next to name_tax. Like the
        /// other entries, it points to a contact only by creditor_id.
        /// </summary>
        public string creditor_id;
        public Boolean business;
        public string fines;
        public string name_tax;
        public string arrears;
        public string description;
        public string group;

        /// <summary>
        /// Group "1" marks a creditor payment entry. The transformer forwards these entries without
        /// filtering them by creditor_id.
        /// </summary>
        public CreditorsPayments()
        {
            group = "1";
            creditor_id = Guid.Empty.ToString();
            business = false;
            name_tax = string.Empty;
            description = string.Empty;
            fines = string.Empty;
            arrears = string.Empty;
        }
    }

}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// One part of an address, given as an id together with a display text. Both start empty.
    /// </summary>
    public class AddressField
    {
        public string id;

        public string text;

        /// <summary>
        /// Empty strings rather than nulls, so reading id or text on a new field never hits null.
        /// </summary>
        public AddressField()
        {
            id = string.Empty;
            text = string.Empty;
        }
    }


    /// <summary>
    /// Структура адреса
    /// </summary>
    public class Address
    {
        /// <summary>
        /// Страна
        /// </summary>
        public AddressField Country;
        /// <summary>
        /// Регион
        /// </summary>
        public AddressField Region;
        /// <summary>
        /// Округ
        /// </summary>
        public AddressField Area;
        /// <summary>
        /// Город
        /// </summary>
        public AddressField City;
        /// <summary>
        /// Населенный пункт
        /// </summary>
        public AddressField Town;
        /// <summary>
        /// Полный адрес
        /// </summary>
        public string text;
        /// <summary>
        /// Улица
        /// </summary>
        public AddressField Street;
        /// <summary>
        /// Дом
        /// </summary>
        public string HouseNumber;
        /// <summary>
        /// Строение
        /// </summary>
        public string KorpusNumber;
        /// <summary>
        /// Квартира
        /// </summary>
        public string FlatNumber;

        /// <summary>
        /// A new address defaults to the country id "RUS" with the text "Россия". Every other part
        /// is a fresh, empty AddressField, so nested access such as City.text works on any newly
        /// built Address.
        /// </summary>
        public Address()
        {
            Country = new AddressField() { id = "RUS", text = "Россия" };
            Region = new AddressField();
            Area = new AddressField();
            City = new AddressField();
            Town = new AddressField();
            Street = new AddressField();
            text = string.Empty;
            HouseNumber = string.Empty;
            KorpusNumber = string.Empty;
            FlatNumber = string.Empty;
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// Информация о должнике
    /// </summary> 
    public class Profile
    {
        /// <summary>
        /// The place of birth is a single string, while the registration address is a full Address
        /// structure.
        /// </summary>
        public string place_birth;
        public Address registration_address;

        public string last_name;

        public string first_name;

        public string middle_name;

        public string last_fio;

        public string date_birth;

        public string snils;

        public string inn;

        public string identification_type;

        public string identification_serial;

        public string identification_number;

        public string identification_issued;

        /// <summary>
        /// Every text field starts empty and the registration address is a new Address. In the
        /// shown code, ArbitrTransformer exposes this same instance as the applicant.
        /// </summary>
        public Profile()
        {
            place_birth = string.Empty;
            registration_address = new Address();            
            last_name = string.Empty;            
            first_name = string.Empty;            
            middle_name = string.Empty;            
            last_fio = string.Empty;            
            date_birth = string.Empty;            
            snils = string.Empty;            
            inn = string.Empty;            
            identification_type = string.Empty;            
            identification_serial = string.Empty;            
            identification_number = string.Empty;            
            identification_issued = string.Empty;
        }
    }

    /// <summary>
    /// The constructor does nothing, so Profile stays null until someone assigns it. DataBankrot's
    /// constructor does this.
    /// </summary>
    public class Main
    {
        public Profile Profile;

        public Main()
        {            
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// A debtor payment entry stores credited_total and credited_percents as text. It is linked to
    /// a contact by debtor_id only.
    /// </summary>
    public class DebtorsPayments
    {
        public string debtor_id;
        public Boolean business;
        public string name;
        public string description;
        public string credited_total;
        public string credited_percents;
        public string group;

        /// <summary>
        /// Group "1" matches the payment code used on the creditor side. The transformer forwards
        /// the list as it is.
        /// </summary>
        public DebtorsPayments()
        {
            group = "1";
            debtor_id = Guid.Empty.ToString();
            name = string.Empty;
            business = false;
            description = string.Empty;
            credited_total = string.Empty;
            credited_percents = string.Empty;
        }
    }

    /// <summary>
    /// Has the same shape as CreditorsNonMonetary but points to a debtor through debtor_id.
    /// </summary>
    public class DebtorsNonMonetary
    {
        public string debtor_id;
        public string content_obligation;
        public Boolean business;
        public string occurrence_agreement;
        public string occurrence_date;
        public string occurrence_number;
        public string description;
        public string group;

        /// <summary>
        /// Group "2" marks a non-monetary debtor entry.
        /// </summary>
        public DebtorsNonMonetary()
        {
            group = "2";
            debtor_id = Guid.Empty.ToString();
            occurrence_number = string.Empty;
            occurrence_date = string.Empty;
            occurrence_agreement = string.Empty;
            business = false;
            content_obligation = string.Empty;
            description = string.Empty;
        }
    }

}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// The constructor does nothing, so Data stays null unless DataBankrot or the caller sets it.
    /// </summary>
    public class Inventory
    {
        public InventoryData Data;

        public Inventory()
        {            
        }

    }

    /// <summary>
    /// Collects the asset categories. Each list or container is created in the constructor, so
    /// categories with nothing in them are empty rather than null.
    /// </summary>
    public class InventoryData
    {
        //Недвижимое имущество
        public ImmovableProperty Immovable;

        //Движемое имущество
        public MovableProperty Movable;

        //Имущество: Счета в банках
        public IList<Accounts> Accounts;

        //Имущество: Доли в уставном капитале, акции
        public IList<Shares> Shares;

        //Имущество: Иные ценные бумаги
        public IList<OtherSecurities> OtherSecurities;

        //Имущество: Денежные средства и подобные активы
        public Cash Cash;

        /// <summary>
        /// Creates every category, including the nested Immovable, Movable and Cash containers,
        /// each of which builds its own lists in turn.
        /// </summary>
        public InventoryData()
        {
            Immovable = new ImmovableProperty();
            Movable = new MovableProperty();
            Accounts = new List<Accounts>();
            Shares = new List<Shares>();
            OtherSecurities = new List<OtherSecurities>();
            Cash = new Cash();
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// Splits real estate into five lists whose element types share ImmovableBase and add no fields
    /// of their own. The list an item sits in is the only thing that sets its kind apart.
    /// </summary>
    public class ImmovableProperty
    {
        public IList<ImmovableLand> Land;

        public IList<ImmovableHome> Home;

        public IList<ImmovableApartments> Apartments;

        public IList<ImmovableGarages> Garages;

        public IList<ImmovableOther> Other;

        /// <summary>
        /// All five lists start empty.
        /// </summary>
        public ImmovableProperty()
        {
            Land = new List<ImmovableLand>();
            Home = new List<ImmovableHome>();
            Apartments = new List<ImmovableApartments>();
            Garages = new List<ImmovableGarages>();
            Other = new List<ImmovableOther>();
        }
    }

    /// <summary>
    /// Fields shared by every kind of real estate. Area and cost are kept as text, and mortgageeId
    /// is a string id that nothing in this file reads.
    /// </summary>
    public class ImmovableBase
    {
        public Address address;
        public string name;
        public string description;
        public string type;
        public string ownership_type;
        public string ownership;
        public string area;
        public string cost;
        public string purchase_name;
        public string purchase_date;
        public string purchase_number;
        public string mortgageeId;
        public string group;


        /// <summary>
        /// Type defaults to "0" and group to "0". Group codes for assets (immovable 0, movable 1,
        /// accounts 2, shares 3, other securities 4, cash 5) repeat values used for obligations, so
        /// a group value only identifies a category together with the list that holds the entry.
        /// </summary>
        public ImmovableBase()
        {
            address = new Address();
            name = string.Empty;
            description = string.Empty;
            type = "0";
            ownership_type = string.Empty;
            ownership = string.Empty;
            area = string.Empty;
            cost = string.Empty;
            purchase_name = string.Empty;
            purchase_date = string.Empty;
            purchase_number = string.Empty;
            group = "0";
            mortgageeId = string.Empty;
        }
    }

    /// <summary>
    /// Adds nothing to ImmovableBase, so it differs from the other kinds only by its list.
    /// </summary>
    public class ImmovableLand : ImmovableBase
    {

    }

    public class ImmovableHome : ImmovableBase
    {

    }

    public class ImmovableApartments : ImmovableBase
    {

    }

    public class ImmovableGarages : ImmovableBase
    {

    }

    public class ImmovableOther : ImmovableBase
    {

    }

}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{

    /// <summary>
    /// Splits vehicles and other movable assets into seven lists. Their element types all come from
    /// MovableBase and add no fields.
    /// </summary>
    public class MovableProperty
    {
        public IList<MovableCars> Cars;

        public IList<MovableLorries> Lorries;

        public IList<MovableMoto> Moto;

        public IList<MovableAgricultural> Agricultural;

        public IList<MovableWater> Water;

        public IList<MovableAir> Air;

        public IList<MovableOther> Other;

        /// <summary>
        /// All seven lists start empty.
        /// </summary>
        public MovableProperty()
        {
            Cars = new List<MovableCars>();
            Lorries = new List<MovableLorries>();
            Moto = new List<MovableMoto>();
            Agricultural = new List<MovableAgricultural>();
            Water = new List<MovableWater>();
            Air = new List<MovableAir>();
            Other = new List<MovableOther>();
        }
    }

    /// <summary>
    /// Fields shared by every kind of movable asset. Year and cost are text.
    /// </summary>
    public class MovableBase
    {
        public Address address;
        public string name;
        public string model;
        public string year;
        public string description;
        public string type;
        public string ownership_type;
        public string ownership;
        public string identification_number;
        public string cost;
        public string mortgageeId;
        public string group;

        /// <summary>
        /// Group defaults to "1" and type to "0", and the address starts as a new Address with the
        /// default country.
        /// </summary>
        public MovableBase()
        {
            address = new Address();
            name = string.Empty;
            model = string.Empty;
            year = string.Empty;
            description = string.Empty;
            type = "0";
            ownership = string.Empty;
            identification_number = string.Empty;
            cost = string.Empty;
            mortgageeId = string.Empty;
            group = "1";
        }
    }

    public class MovableCars : MovableBase
    {

    }

    public class MovableLorries : MovableBase
    {

    }

    public class MovableMoto : MovableBase
    {

    }

    public class MovableAgricultural : MovableBase
    {

    }

    public class MovableWater : MovableBase
    {

    }

    public class MovableAir : MovableBase
    {

    }

    public class MovableOther : MovableBase
    {

    }

}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// A bank account entry. It keeps its balance as text along with the account number and the
    /// bank identifier field.
    /// </summary>
    public class Accounts
    {
        public Address address;
        public string name;
        public string description;
        public string type;
        public string valuta;
        public string date_opening;
        public string balance;
        public string group;
        public string account_number;
        public string account_bik;

        /// <summary>
        /// Type defaults to the literal "Депозитный" and group to "2". Valuta and date_opening
        /// start empty.
        /// </summary>
        public Accounts()
        {
            address = new Address();
            name = string.Empty;
            description = string.Empty;
            type = "Депозитный";
            valuta = string.Empty;
            date_opening = string.Empty;
            balance = string.Empty;
            group = "2";
            account_number = string.Empty;
            account_bik = string.Empty;
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// A holding in a company's capital. The share is described through several text fields
    /// (portion, nominal, stock) and is not computed.
    /// </summary>
    public class Shares
    {
        public Address address;
        public string name;
        public string description;
        public string form_incorporation;
        public string capital;
        public string proportion_portion;
        public string proportion_nominal;
        public string proportion_stock;
        public string participation_agreement;
        public string participation_date;
        public string participation_number;
        public string capital_sum;
        public string farm_property;
        public string farm_share;
        public string group;

        /// <summary>
        /// Group "3"; every other text field starts empty.
        /// </summary>
        public Shares()
        {
            address = new Address();
            name = string.Empty;
            description = string.Empty;
            form_incorporation = string.Empty;
            capital = string.Empty;
            proportion_portion = string.Empty;
            proportion_nominal = string.Empty;
            proportion_stock = string.Empty;
            participation_agreement = string.Empty;
            participation_date = string.Empty;
            participation_number = string.Empty;
            capital_sum = string.Empty;
            farm_property = string.Empty;
            farm_share = string.Empty;
            group = "3";
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// An entry for other securities, with nominal, total and total_cost all stored as text.
    /// </summary>
    public class OtherSecurities
    {
        public Address address;
        public string description;
        public string person_released_security;
        public string nominal;
        public string total;
        public string total_cost;
        public string name;
        public string group;

        /// <summary>
        /// Group "4"; every other text field starts empty.
        /// </summary>
        public OtherSecurities()
        {
            address = new Address();
            name = string.Empty;
            description = string.Empty;
            person_released_security = string.Empty;
            nominal = string.Empty;
            total = string.Empty;
            total_cost = string.Empty;
            group = "4";
        }
    }
}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization
{
    /// <summary>
    /// Splits money and valuables into five lists whose element types share CashBase.
    /// </summary>
    public class Cash
    {
        //ДС - Денежные средства
        public IList<CashFund> Fund;

        //ДС - Драгоценности
        public IList<CashJewelry> Jewelry;

        //ДС -Предметы коллекционирования и иные предметы искусства
        public IList<CashArt> Art;

        //ДС - Профессиональные инструменты и прочие предметы служебного пользования
        public IList<CashProfessional> Professional;

        //ДС - Прочее
        public IList<CashOther> Other;

        /// <summary>
        /// All five lists start empty.
        /// </summary>
        public Cash()
        {
            Fund = new List<CashFund>();
            Jewelry = new List<CashJewelry>();
            Art = new List<CashArt>();
            Professional = new List<CashProfessional>();
            Other = new List<CashOther>();
        }
    }

    /// <summary>
    /// Fields shared by every money or valuables entry. The location fields describe where the
    /// asset is held, and mortgageeId is a string id that nothing in this file reads.
    /// </summary>
    public class CashBase
    {
        public Address address;
        public string type;
        public string name;
        public string cost_sum;
        public string location_type;
        public string location_credit_institution;
        public string location_agreement;
        public string location_number;
        public string location_date;
        public string description;
        public string mortgageeId;
        public string group;

        /// <summary>
        /// Type and location_type both default to "0", and group to "5".
        /// </summary>
        public CashBase()
        {
            address = new Address();
            type = "0";
            name = string.Empty;
            cost_sum = string.Empty;
            location_type = "0";
            location_credit_institution = string.Empty;
            location_agreement = string.Empty;
            location_number = string.Empty;
            location_date = string.Empty;
            description = string.Empty;
            mortgageeId = string.Empty;
            group = "5";
        }

    }

    public class CashFund : CashBase
    {

    }

    public class CashJewelry : CashBase
    {

    }

    public class CashArt : CashBase
    {

    }

    public class CashProfessional : CashBase
    {

    }

    public class CashOther : CashBase
    {

    }

}

namespace OBVEVO.WebForms.Forms.Menu.BankruptcyPetitionPhysical.Serialization.Arbitr
{
    /// <summary>
    /// Структура информации о кредиторах
    /// </summary>
    public class ArbitrCreditorsSection
    {
        /// <summary>
        /// Holds one item for each contact that has at least one monetary creditor entry;
        /// TransformCreditors builds it.
        /// </summary>
        public IList<ArbitrCreditorMonetary> creditors;
        /// <summary>
        /// Неденежные обязательства
        /// </summary>        
        public IList<CreditorsNonMonetary> nonMonetary;
        /// <summary>
        /// Обязательные платежи
        /// </summary>
        public IList<CreditorsPayments> payments;
    }

    /// <summary>
    /// Pairs a contact with the monetary creditor entries whose creditor_id equals that contact's
    /// id.
    /// </summary>
    public class ArbitrCreditorMonetary
    {
        public Contact creditor;
        public IList<CreditorsMonetary> monetary;
    }

    /// <summary>
    /// The output of ArbitrTransformer. It holds references into the source DataBankrot and not
    /// copies of it.
    /// </summary>
    public class ArbitrData
    {
        public ArbitrCreditorsSection creditorsSection;
        public ArbitrDebtorsSection debtorsSection;
        public Profile applicant;
    }

    /// <summary>
    /// Структура информации о дожниках
    /// </summary>
    public class ArbitrDebtorsSection
    {
        public IList<ArbitrDebtorMonetary> debtors;

        public IList<DebtorsNonMonetary> nonMonetary;

        public IList<DebtorsPayments> payments;
    }

    public class ArbitrDebtorMonetary
    {
        public Contact debtor;
        public IList<DebtorsMonetary> monetary;
    }

    /// <summary>
    /// Reshapes one DataBankrot into ArbitrData. The work happens on each call to
    /// GetTransformerArbitrData, not in the constructor.
    /// </summary>
    public class ArbitrTransformer
    {
        /// <summary>
        /// The object is stored without copying, so any change made to it after construction shows
        /// up in the next transform.
        /// </summary>
        private readonly DataBankrot _sourceData;

        public ArbitrTransformer(DataBankrot bankrotContent)
        {
            _sourceData = bankrotContent;
        }

        /// <summary>
        /// Builds a new ArbitrData on each call. The applicant is the source's own Profile
        /// instance, so editing one edits the other. The creditor and debtor transforms read the
        /// source independently, so their order does not affect the result.
        /// </summary>
        public ArbitrData GetTransformerArbitrData()
        {
            var data = new ArbitrData();
            data.applicant = _sourceData.Main.Profile;

            TransformCreditors(_sourceData, data);
            TransformDebitors(_sourceData, data);

            return data;
        }

        /// <summary>
        /// For example, with contacts "a" and "b" and debtor monetary entries for "a", "a" and "c",
        /// the result lists only "a" with its two entries. Contact "b" is dropped because nothing
        /// matches it, and the entry for "c" is dropped because no contact has that id.
        /// </summary>
        private void TransformDebitors(DataBankrot bankrotContent, ArbitrData transformedData)
        {
            // NonMonetary and Payments are the source lists themselves, so adding to them later
            // also changes this section.
            transformedData.debtorsSection = new ArbitrDebtorsSection
            {
                debtors = new List<ArbitrDebtorMonetary>(),
                nonMonetary = bankrotContent.Debtors.Data.NonMonetary,
                payments = bankrotContent.Debtors.Data.Payments
            };

            // Goes through every contact, whatever its type_contact. A contact whose id matches
            // both creditor and debtor entries shows up in both sections. If two contacts share an
            // id, each one gets the same entries.
            foreach (var debtor in bankrotContent.Contacts)
            {
                // ToList creates a new list for each contact, but the entries in it are the same
                // objects as in the source.
                var monetary = new ArbitrDebtorMonetary
                {
                    monetary = bankrotContent.Debtors.Data.Monetary.Where(m => m.debtor_id == debtor.id).ToList(),
                    debtor = debtor
                };
                // Only monetary matches count here. A contact that has only payment or
                // non-monetary entries is left out of debtors.
                if (monetary.monetary.Count > 0)
                {
                    transformedData.debtorsSection.debtors.Add(monetary);
                }
            }
        }

        /// <summary>
        /// Mirrors TransformDebitors on the creditor side, grouping Creditors.Data.Monetary by
        /// creditor_id. Monetary entries whose id matches no contact do not appear anywhere in the
        /// output.
        /// </summary>
        private void TransformCreditors(DataBankrot bankrotContent, ArbitrData transformedData)
        {
            transformedData.creditorsSection = new ArbitrCreditorsSection
            {
                creditors = new List<ArbitrCreditorMonetary>(),
                nonMonetary = bankrotContent.Creditors.Data.NonMonetary,
                payments = bankrotContent.Creditors.Data.Payments
            };

            // Goes through the full contact list, so debtor-type contacts are also tried here;
            // they are kept only if some creditor entry carries their id.
            foreach (var creditor in bankrotContent.Contacts)
            {
                var monetary = new ArbitrCreditorMonetary()
                {
                    monetary = bankrotContent.Creditors.Data.Monetary.Where(m => m.creditor_id == creditor.id).ToList(),
                    creditor = creditor
                };
                // Contacts with no monetary creditor entry are skipped, so the creditors list can
                // be empty even when the source has contacts.
                if (monetary.monetary.Count > 0)
                {
                    transformedData.creditorsSection.creditors.Add(monetary);
                }
            }
        }
    }
}
