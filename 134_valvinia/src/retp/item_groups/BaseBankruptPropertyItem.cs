using System;

namespace valvinia.retp.item_groups
{
    public class AddressField
    {
        public string id { get; set; }
        public string text { get; set; }
    }
    /// <summary>
    /// ЭРСБ-функция
    /// ФизическоеЛицо
    /// </summary>
    public class AddressEng
    {
        public AddressField Country { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ФизическоеЛицо
        /// </summary>
        public AddressField Region { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ФизическоеЛицо
        /// </summary>
        public AddressField Area { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ФизическоеЛицо
        /// </summary>
        public AddressField City { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ФизическоеЛицо
        /// </summary>
        public AddressField Town { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ФизическоеЛицо
        /// </summary>
        public AddressField Street { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ФизическоеЛицо
        /// </summary>
        public string HouseNumber { get; set; }
        public string KorpusNumber { get; set; }
        public string FlatNumber { get; set; }
        public string text { get; set; }

        /// <summary>
        /// Fills every part with an empty object or string, so callers can read nested fields
        /// without null checks.
        /// </summary>
        public AddressEng()
        {
            this.Country = new AddressField();
            this.Region = new AddressField();
            this.Area = new AddressField();
            this.City = new AddressField();
            this.Town = new AddressField();
            this.Street = new AddressField();
            this.HouseNumber = string.Empty;
            this.KorpusNumber = string.Empty;
            this.FlatNumber = string.Empty;
            this.text = string.Empty;
        }
    }
    public class BasePropertyItem
    {
        /// <summary>
        /// тип обременения: совместная собственность
        /// </summary>
        public const string SHARE_OWNERSHIP_TYPE = "1";
        public Guid group_id { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_Доля
        /// </summary>
        public string type { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_Доля
        /// </summary>
        public string name { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_Доля
        /// </summary>
        public string report_string { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_Доля
        /// </summary>
        public string inventory_report { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_Доля
        /// </summary>
        public string object_not_in_KM { get; set; }
        public string description { get; set; }
        public string ownership_type { get; set; }
        public AddressEng address { get; set; }

        /// <summary>
        /// Only address is filled here; the string fields stay null until a subclass or the caller
        /// sets them.
        /// </summary>
        public BasePropertyItem()
        {
            this.address = new AddressEng();
        }
    }
    /// <summary>
    /// Залогодатель
    /// </summary>
    public class MortgageeAddress
    {
        /// <summary>
        /// Регион
        /// </summary>
        public string
            Регион { get; set; }

        /// <summary>
        /// Район
        /// </summary>
        public string
            Район { get; set; }

        /// <summary>
        /// Город
        /// </summary>
        public string
            Город { get; set; }

        /// <summary>
        /// Улица
        /// </summary>
        public string
            Улица { get; set; }

        /// <summary>
        /// Дом
        /// </summary>
        public string
            Дом { get; set; }

        /// Корпус
        public string
            Корпус { get; set; }

        /// <summary>
        /// Квртира
        /// </summary>
        public string
            Квартира { get; set; }

        /// <summary>
        /// Индекс
        /// </summary>
        public string
            Индекс { get; set; }
        /// <summary>
        /// Полный адрес
        /// </summary>
        public string
           полныйАдрес { get; set; }

        public MortgageeAddress()
        {
            this.Регион = string.Empty;
            this.Район = string.Empty;
            this.Город = string.Empty;
            this.Улица = string.Empty;
            this.Дом = string.Empty;
            this.Корпус = string.Empty;
            this.Квартира = string.Empty;
            this.Индекс = string.Empty;
            this.полныйАдрес = string.Empty;
        }
    }
    /// <summary>
    /// Залогодатель
    /// </summary>
    public class MortgageeItem
    {
        public string name { get; set; }
        public string inn { get; set; }
        public string agreement { get; set; }
        public MortgageeAddress address { get; set; }
        public string claimId { get; set; }

        public MortgageeItem()
        {
            this.name = string.Empty;
            this.inn = string.Empty;
            this.agreement = string.Empty;
            // The nested address is created here, so address fields can be read right after
            // construction.
            this.address = new MortgageeAddress();
            this.claimId = string.Empty;
        }
    }
    /// <summary>
    /// Base for sellable items: sale contract data, the three cost figures and pledge details.
    /// </summary>
    public class PersonalPropertySale : BasePropertyItem
    {
        /// <summary>
        /// Sale data and costs are kept as strings, so no number or date format is checked here.
        /// </summary>
        public string
            object_sale_data_dogovor { get; set; }

        public string
            object_sale_number_dogovor { get; set; }

        public string
            object_sale_value { get; set; }

        public bool
            object_is_sale { get; set; }

        /// <summary>
        /// определяет стоимость имущества на основе 
        /// стоимости равной рыночной
        /// </summary>
        public string cost { get; set; }

        /// <summary>
        /// определяет стоимость имущества на основе 
        /// кадастровой стоимости
        /// </summary>
        public string cost_FU { get; set; }

        /// <summary>
        /// определяет кадастровую стоимость имущества
        /// </summary>
        public string cost_appraiser { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ДвижимоеИмущество_Доля
        /// </summary>
        public bool object_not_sale { get; set; }

        /// <summary>
        /// Идентификатор залогодателя
        /// </summary>
        public Guid? mortgageeId { get; set; }
        /// <summary>
        /// №  и дата договора залога
        /// </summary>
        public string
            agreement { get; set; }
        /// <summary>
        /// Информация о переходе права собственности
        /// </summary>
        public string ownership { get; set; }
        /// <summary>
        /// Залогодатель
        /// </summary>
        public MortgageeItem mortgagee { get; set; }
        /// <summary>
        /// Сведения по залогу
        /// </summary>
        public string morgagee_report { get; set; }
        /// <summary>
        /// Объект находится в залоге (да/нет)
        /// </summary>
        public bool owned_by_mortgagee { get; set; }
        /// <summary>
        /// Сумма задолженности
        /// </summary>
        public string owned_by_price { get; set; }
        /// <summary>
        /// Правоустанавливающий документ
        /// </summary>
        public string owned_by_reason { get; set; }

        /// <summary>
        /// Every string starts empty and both flags start false, so a new item reads as unsold and
        /// not pledged until set.
        /// </summary>
        public PersonalPropertySale()
        {
            this.object_sale_data_dogovor = string.Empty;
            this.object_sale_number_dogovor = string.Empty;
            this.object_sale_value = string.Empty;
            this.object_is_sale = false;
            this.cost = string.Empty;
            this.cost_FU = string.Empty;
            this.cost_appraiser = string.Empty;
            this.object_not_sale = false;
            // Null means no pledgee is linked; the mortgagee object below is still created and
            // filled with empty strings.
            this.mortgageeId = null;
            this.agreement = string.Empty;
            this.ownership = string.Empty;
            this.mortgagee = new MortgageeItem();
            this.morgagee_report = string.Empty;
            this.owned_by_mortgagee = false;
            this.owned_by_price = string.Empty;
            this.owned_by_reason = string.Empty;
        }
    }
    /// <summary>
    /// недвижимое имущество
    /// </summary>
    public class ImmovableItem : PersonalPropertySale
    {
        /// <summary>
        /// Возможные значения поля type класса ImmovableItem 
        /// (согласно справочнику ЭРСБ
        /// RU.Properties.TYPE.xlsx)
        /// для обработки с помощью 
        /// GetItemType
        /// </summary>
        public const string IMMOVABLE_ITEM_TYPE_0 = "0";//"Земельные участки";
        public const string IMMOVABLE_ITEM_TYPE_1 = "1";//"Жилые дома, дачи";
        public const string IMMOVABLE_ITEM_TYPE_2 = "2";//"Квартиры";
        public const string IMMOVABLE_ITEM_TYPE_3 = "3";//"Гаражи";
        public const string IMMOVABLE_ITEM_TYPE_4 = "4";//"Иное недвижимое имущество"

        /// <summary>
        /// ЭРСБ-функция
        /// Недвижимость
        /// </summary>
        public string category { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// Недвижимость
        /// </summary>
        public string kadastr_number { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// Недвижимость
        /// </summary>
        public string allowed_use { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// Недвижимость
        /// </summary>
        public string area { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// Недвижимость
        /// </summary>
        public string purchase_name { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// Недвижимость
        /// </summary>
        public string purchase_date { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// Недвижимость
        /// </summary>
        public string purchase_number { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ЗданиеСооружение
        /// </summary>
        public string count_floor { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ЗданиеСооружение
        /// </summary>
        public string floor { get; set; }
        public string vid { get; set; }

        /// <summary>
        /// type and vid are not set here, so they stay null and GetItemType returns an empty string
        /// for a new item.
        /// </summary>
        public ImmovableItem()
        {
            this.category = string.Empty;
            this.kadastr_number = string.Empty;
            this.allowed_use = string.Empty;
            this.area = string.Empty;
            this.purchase_name = string.Empty;
            this.purchase_date = string.Empty;
            this.purchase_number = string.Empty;
            this.count_floor = string.Empty;
            this.floor = string.Empty;
        }
        /// <summary>
        /// Gets the string type value for item's type.
        /// </summary>
        /// <returns>
        /// string type value
        /// </returns>
        public string GetItemType()
        {
            string result = string.Empty;
            switch (this.type)
            {
                case IMMOVABLE_ITEM_TYPE_0:
                    {
                        result = "Земельные участки";
                        break;
                    }
                case IMMOVABLE_ITEM_TYPE_1:
                    {
                        result = "Жилые дома, дачи";
                        break;
                    }
                case IMMOVABLE_ITEM_TYPE_2:
                    {
                        result = "Квартиры";
                        break;
                    }
                case IMMOVABLE_ITEM_TYPE_3:
                    {
                        result = "Гаражи";
                        break;
                    }
                case IMMOVABLE_ITEM_TYPE_4:
                    {
                        result = "Иное недвижимое имущество";
                        break;
                    }
                default:
                    {
                        result = string.Empty;
                        break;
                    }
            }
            return result;
        }
    }
    /// <summary>
    /// движимое имущество
    /// </summary>
    public class MovableItem : PersonalPropertySale
    {
        /// <summary>
        /// Возможные значения поля type класса MovableItem 
        /// (согласно справочнику ЭРСБ
        /// RU.Properties.TYPE.xlsx)
        /// </summary>
        public const string MOVABLE_ITEM_TYPE_0 = "0";//"Наземный транспорт";
        public const string MOVABLE_ITEM_TYPE_1 = "1";//"Автомототранспортные средства и тракторная техника";
        public const string MOVABLE_ITEM_TYPE_2 = "2";//"Воздушные суда";
        public const string MOVABLE_ITEM_TYPE_3 = "3";//"Суда и прочие плавучие технические средства";
        public const string MOVABLE_ITEM_TYPE_4 = "4";//"Оборотные материальные активы";
        public const string MOVABLE_ITEM_TYPE_5 = "5";//"Оборудование и станки";
        public const string MOVABLE_ITEM_TYPE_6 = "6";//"Иные основные средства";

        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string model { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string marka { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string identification_number { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string pts { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string color { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string gos_number { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string country { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string model_engine { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string type_engine { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string volume_engine { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string power_engine { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string engine_number { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string chassis_number { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string body_number { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string max_massa { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string massa { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string ecological_class { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string organization_manufacturer { get; set; }
        /// <summary>
        /// ЭРСБ-функция
        /// ТС
        /// </summary>
        public string year { get; set; }
        public string vid { get; set; }

        /// <summary>
        /// A new movable item defaults to type "0" with a car name, "Индивидуальная" as vid and
        /// ownership_type "0".
        /// </summary>
        public MovableItem()
        {
            this.name = "Легковой автомобиль";
            this.type = "0";
            this.model = string.Empty;
            this.marka = string.Empty;
            this.identification_number = string.Empty;
            this.pts = string.Empty;
            this.color = string.Empty;
            this.gos_number = string.Empty;
            this.country = string.Empty;
            this.model_engine = string.Empty;
            this.type_engine = string.Empty;
            this.volume_engine = string.Empty;
            this.power_engine = string.Empty;
            this.engine_number = string.Empty;
            this.chassis_number = string.Empty;
            this.body_number = string.Empty;
            this.max_massa = string.Empty;
            this.massa = string.Empty;
            this.ecological_class = string.Empty;
            this.organization_manufacturer = string.Empty;
            this.year = string.Empty;
            this.vid = "Индивидуальная";
            this.ownership_type = "0";
        }
    }
}
