/*
 * Describes one piece of real estate offered for sale, with category, cadastral, area, floor,
 * ownership and purchase-document fields bound to JSON keys through Newtonsoft attributes. The
 * constructor blanks most string fields so the report code can test them with IsNullOrEmpty.
 * GetItemTypeText turns the ItemType code into a label. GetReportString assembles the report
 * sentence by passing each field through AddToReportString, which picks a leading or a continuing
 * prefix depending on whether text has already been written. Which optional parts appear depends
 * on the ItemType, Category and OwnershipType codes.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Элемент со сведениями о недвижимом имуществе для продажи
    /// </summary>
    public class ImmovableItem : PersonalPropertySale, PropertyItemInterface.IReportable
    {
        #region Константы
        /// <summary>
        /// String codes compared with ItemType by both GetItemTypeText and the floor check in
        /// GetReportString; matching is exact, so "02" or " 2" fits none of them.
        /// </summary>
        public const string MOVABLE_ITEM_TYPE_0 = "0";
        public const string MOVABLE_ITEM_TYPE_1 = "1";
        public const string MOVABLE_ITEM_TYPE_2 = "2";
        public const string MOVABLE_ITEM_TYPE_3 = "3";
        public const string MOVABLE_ITEM_TYPE_4 = "4";
        #endregion

        #region Поле "Категория"
        private string category;
        /// <summary>
        /// Категория
        /// </summary>
        [Newtonsoft.Json.JsonProperty("category")]
        public string Category
        {
            get
            {
                return category;
            }
            set
            {
                category =
                    value;
            }
        }
        #endregion


        #region Поле "Кадастровый номер"
        /// <summary>
        /// Serialized under the key kadastr_number and added to the report only when it is
        /// non-empty.
        /// </summary>
        private string cadastralNumber;
        /// <summary>
        /// Кадастровый номер
        /// </summary>
        [Newtonsoft.Json.JsonProperty("kadastr_number")]
        public string CadastralNumber
        {
            get
            {
                return cadastralNumber;
            }
            set
            {
                cadastralNumber =
                    value;
            }
        }
        #endregion


        #region Поле "Разрешённое использование"
        private string allowedUse;
        /// <summary>
        /// Разрешённое использование
        /// </summary>
        [Newtonsoft.Json.JsonProperty("allowed_use")]
        public string AllowedUse
        {
            get
            {
                return allowedUse;
            }
            set
            {
                allowedUse =
                    value;
            }
        }
        #endregion


        #region Поле "Площадь"
        /// <summary>
        /// Area is text appended as it stands with the unit "кв.м." after it; no numeric check is
        /// made.
        /// </summary>
        private string area;
        /// <summary>
        /// Площадь
        /// </summary>
        [Newtonsoft.Json.JsonProperty("area")]
        public string Area
        {
            get
            {
                return area;
            }
            set
            {
                area =
                    value;
            }
        }
        #endregion


        #region Поле "Документ о приобретении недвижимости, наименование документа"
        private string purchaseDocumentName;
        /// <summary>
        /// Документ о приобретении недвижимости, наименование документа
        /// </summary>
        [Newtonsoft.Json.JsonProperty("purchase_name")]
        public string PurchaseDocumentName
        {
            get
            {
                return purchaseDocumentName;
            }
            set
            {
                purchaseDocumentName =
                    value;
            }
        }
        #endregion


        #region Поле "Документ о приобретении недвижимости, дата документа"
        private string purchaseDocumentDate;
        /// <summary>
        /// Документ о приобретении недвижимости, дата документа
        /// </summary>
        [Newtonsoft.Json.JsonProperty("purchase_date")]
        public string PurchaseDocumentDate
        {
            get
            {
                return purchaseDocumentDate;
            }
            set
            {
                purchaseDocumentDate =
                    value;
            }
        }
        #endregion


        #region Поле "Документ о приобретении недвижимости, регистрационный номер"
        private string purchaseDocumentNumber;
        /// <summary>
        /// Документ о приобретении недвижимости, регистрационный номер
        /// </summary>
        [Newtonsoft.Json.JsonProperty("purchase_number")]
        public string PurchaseDocumentNumber
        {
            get
            {
                return purchaseDocumentNumber;
            }
            set
            {
                purchaseDocumentNumber =
                    value;
            }
        }
        #endregion


        #region Поле "Количество этажей"
        private string countFloor;
        /// <summary>
        /// Количество этажей
        /// </summary>
        [Newtonsoft.Json.JsonProperty("count_floor")]
        public string CountFloor
        {
            get
            {
                return countFloor;
            }
            set
            {
                countFloor =
                    value;
            }
        }
        #endregion


        #region Поле "Этаж"
        /// <summary>
        /// The floor reaches the report only for ItemType "2" or "4".
        /// </summary>
        private string floor;
        /// <summary>
        /// Этаж
        /// </summary>
        [Newtonsoft.Json.JsonProperty("floor")]
        public string Floor
        {
            get
            {
                return floor;
            }
            set
            {
                floor =
                    value;
            }
        }
        #endregion


        #region Поле "Вид собственности"
        /// <summary>
        /// Bound to the JSON key vid; GetReportString builds the ownership part from OwnershipType,
        /// not from this field.
        /// </summary>
        private string ownershipKind;
        /// <summary>
        /// Вид собственности
        /// </summary>
        [Newtonsoft.Json.JsonProperty("vid")]
        public string OwnershipKind
        {
            get
            {
                return ownershipKind;
            }
            set
            {
                ownershipKind =
                    value;
            }
        }
        #endregion


        #region Конструктор
        /// <summary>
        /// The base constructor runs first, then the listed string fields are set to empty so they
        /// start non-null; OwnershipKind is not among them.
        /// </summary>
        public ImmovableItem() : base()
        {
            this.Category = String.Empty;
            this.CadastralNumber = String.Empty;
            this.AllowedUse = String.Empty;
            this.Area = String.Empty;
            this.PurchaseDocumentName = String.Empty;
            this.PurchaseDocumentDate = String.Empty;
            this.PurchaseDocumentNumber = String.Empty;
            this.CountFloor = String.Empty;
            this.Floor = String.Empty;
        }
        #endregion


        #region Метод GetItemTypeText (Получение отображения типа объекта)
        /// <summary>
        /// Получение отображения типа объекта
        /// </summary>
        /// <returns></returns>
        public string GetItemTypeText()
        {
            // Maps the ItemType code to its label; a code outside "0" to "4", including null,
            // falls to the default branch and gives an empty string.
            switch (ItemType)
            {
                case MOVABLE_ITEM_TYPE_0:
                    return "Земельные участки";
                case MOVABLE_ITEM_TYPE_1:
                    return "Жилые дома, дачи";
                case MOVABLE_ITEM_TYPE_2:
                    return "Квартиры";
                case MOVABLE_ITEM_TYPE_3:
                    return "Гаражи";
                case MOVABLE_ITEM_TYPE_4:
                    return "Иное недвижимое имущество";
                default:
                    return String.Empty;
            }
        }
        #endregion


        #region Метод AddToReportString (Добавление в строку для отчета)
        /// <summary>
        /// Добавление в строку для отчета
        /// </summary>
        /// <param name="reportString"></param>
        /// <param name="prefixNotEmpty"></param>
        /// <param name="prefixEmpty"></param>
        /// <param name="s"></param>
        /// <param name="postfix"></param>
        public void AddToReportString(ref StringBuilder reportString, string prefixNotEmpty, string prefixEmpty, string s, string postfix)
        {
            // A null or empty s appends nothing at all, neither prefix nor postfix, so callers may
            // pass optional fields without their own check.
            if (!String.IsNullOrEmpty(s))
            {
                // The first piece written gets prefixEmpty, a capitalised label, and later pieces
                // get prefixNotEmpty, which starts with a comma. For example, Area "50" on an
                // empty builder gives "Площадь: 50 кв.м.", and after "Дом" it gives "Дом, площадь
                // 50 кв.м.".
                if (reportString.Length > 0)
                {
                    reportString.Append(prefixNotEmpty);
                }
                else
                {
                    reportString.Append(prefixEmpty);
                }

                reportString.Append(s);

                if (!String.IsNullOrEmpty(postfix))
                {
                    reportString.Append(postfix);
                }
            }
        }
        #endregion


        #region Метод GetReportString (Получение отображения элемента имущества в отчете)
        /// <summary>
        /// Получение отображения элемента недвижимого имущества в отчете при формировании файлов Приложения №24
        /// </summary>
        /// <returns></returns>
        public string GetReportString()
        {
            StringBuilder reportString = new StringBuilder();
            // Name goes first with no label, so when it is present every later part uses its
            // comma-led prefix.
            string tmpStr = Name;
            if (!String.IsNullOrEmpty(tmpStr))
            {
                reportString.Append(tmpStr);
            }

            if (!String.IsNullOrEmpty(Area))
            {
                AddToReportString(ref reportString, ", площадь ", "Площадь: ", Area, " кв.м.");
            }
            // Category "0" selects the land-category label and any other value selects the purpose
            // label. An empty Category still adds nothing, because AddToReportString skips empty
            // values.
            if (Category == "0")
            {
                AddToReportString(ref reportString, ", категория земель: ", "Категория земель: ", Category, String.Empty);
            }
            else
            {
                AddToReportString(ref reportString, ", назначение: ", "Назначение: ", Category, String.Empty);
            }
            // The floor count is added for every item type whenever it is non-empty.
            AddToReportString(ref reportString, ", количество этажей: ", "Количество этажей: ", CountFloor, String.Empty);

            string itemType = ItemType;
            // Only codes "2" and "4", which GetItemTypeText labels as apartments and other real
            // estate, add the floor.
            if (itemType == MOVABLE_ITEM_TYPE_2 || itemType == MOVABLE_ITEM_TYPE_4)
            {
                AddToReportString(ref reportString, ", этаж: ", "этаж", Floor, String.Empty);
            }

            tmpStr = String.Empty;
            // Address is checked for null before FullAddress is read, so a missing address object
            // leaves tmpStr empty instead of throwing.
            if (Address != null && !String.IsNullOrEmpty(Address.FullAddress))
            {
                tmpStr = Address.FullAddress;
            }

            // Both branches make the same call, and an empty tmpStr adds nothing, since
            // AddToReportString skips empty values.
            if (!String.IsNullOrEmpty(tmpStr))
            {
                AddToReportString(ref reportString, ", адрес (местонахождение): ", "Адрес (местонахождение): ", tmpStr, string.Empty);
            }
            else
            {
                AddToReportString(ref reportString, ", адрес (местонахождение): ", "Адрес (местонахождение): ", tmpStr, string.Empty);
            }

            if (!String.IsNullOrEmpty(CadastralNumber))
            {
                AddToReportString(ref reportString, ", кадастровый (условный) номер: ", "Кадастровый (условный) номер: ", CadastralNumber, String.Empty);
            }

            // Unlike the receivable-debt item, the description here is added with no visibility
            // flag; it takes ", " after earlier text and no prefix when it comes first.
            if (!String.IsNullOrEmpty(Description))
            {
                AddToReportString(ref reportString, ", ", "", Description, String.Empty);
            }

            // itemType is reused for the ownership code. "0" adds individual ownership, "1" adds
            // shared ownership with OwnershipAmount in the text (for example "1/2" gives "долевая,
            // размер доли: 1/2."), "2" adds joint ownership, and any other value adds nothing.
            itemType = OwnershipType;
            switch (itemType)
            {
                case "0":
                    AddToReportString(ref reportString, ", вид собственности: ", "Вид собственности:", "индивидуальная.", String.Empty);
                    break;
                case "1":
                    AddToReportString(ref reportString, ", вид собственности: ", "Вид собственности:", String.Format("долевая, размер доли: {0}.", OwnershipAmount), String.Empty);
                    break;
                case "2":
                    AddToReportString(ref reportString, ", вид собственности: ", "Вид собственности:", "совместная.", String.Empty);
                    break;
            }

            return reportString.ToString();
        }
        #endregion
    }
}
