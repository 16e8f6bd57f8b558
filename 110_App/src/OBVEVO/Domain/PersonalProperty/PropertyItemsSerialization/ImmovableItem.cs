/*
 * Models a real-estate item and renders it as one comma-separated report line. GetReportString
 * walks the fields in a fixed order: name, area, category, floor count, floor, address, cadastral
 * number, description, ownership. It passes each through AddToReportString, which skips empty
 * values and uses a capitalised label while the builder is still empty. The constructor sets the
 * text fields it lists to empty strings, so a fresh instance needs no null handling for them. The
 * type constants are the codes that ItemType is compared against, both here and in
 * GetItemTypeText.
 */
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public class ImmovableItem : PersonalPropertySale, IReportable
	{
		public const string MOVABLE_ITEM_TYPE_0 = "0";	//Земельные участки
		public const string MOVABLE_ITEM_TYPE_1 = "1";	//Жилые дома, дачи
		public const string MOVABLE_ITEM_TYPE_2 = "2";	//Квартиры
		public const string MOVABLE_ITEM_TYPE_3 = "3";	//Гаражи
		public const string MOVABLE_ITEM_TYPE_4 = "4";	//Иное недвижимое имущество

		[JsonProperty("category")]
		public string Category { get; set; }
		
		[JsonProperty("kadastr_number")]
		public string CadastralNumber { get; set; }
		
		[JsonProperty("allowed_use")]
		public string AllowedUse { get; set; }
		
		[JsonProperty("area")]
		public string Area { get; set; }
		
		[JsonProperty("purchase_name")]
		public string PurchaseDocumentName { get; set; }
		
		[JsonProperty("purchase_date")]
		public string PurchaseDocumentDate { get; set; }
		
		[JsonProperty("purchase_number")]
		public string PurchaseDocumentNumber { get; set; }
		
		[JsonProperty("count_floor")]
		public string CountFloor { get; set; }
		
		[JsonProperty("floor")]
		public string Floor { get; set; }
		
		[JsonProperty("vid")]
		public string OwnershipKind { get; set; }

		public ImmovableItem()
		{
			Category = string.Empty;
			CadastralNumber = string.Empty;
			AllowedUse = string.Empty;
			Area = string.Empty;
			PurchaseDocumentName = string.Empty;
			PurchaseDocumentDate = string.Empty;
			PurchaseDocumentNumber = string.Empty;
			CountFloor = string.Empty;
			Floor = string.Empty;
		}

		public string GetItemTypeText()
		{
			// Any ItemType outside "0" to "4", null included, falls to default and returns an
			// empty string.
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
					return string.Empty;
			}
		}
		
		public void AddToReportString(ref StringBuilder reportString, string prefixNotEmpty, string prefixEmpty, string s, string postfix)
		{
			// Nothing is appended for a null or empty s, so callers can pass optional fields
			// directly; this helper has no flag that forces an empty value through.
			if (!string.IsNullOrEmpty(s))
			{
				if (reportString.Length > 0)
				{
					reportString.Append(prefixNotEmpty);
				}
				else
				{
					reportString.Append(prefixEmpty);
				}
				reportString.Append(s);
				if (!string.IsNullOrEmpty(postfix))
				{
					reportString.Append(postfix);
				}
			}
		}
		
		public string GetReportString()
		{
			StringBuilder reportString = new StringBuilder();

			var tempStr = Name;
			if (!string.IsNullOrEmpty(tempStr))
			{
				reportString.Append(tempStr);
			}
			if (!string.IsNullOrEmpty(Area))
			{
				AddToReportString(ref reportString, ", площадь ", "Площадь: ", Area, " кв.м.");
			}

			// Only the label depends on Category == "0"; in both branches the Category value
			// itself is what gets printed.
			if (Category == "0")
			{
				AddToReportString(ref reportString, ", категория земель: ", "Категория земель: ", Category, string.Empty);
			}
			else
			{
				AddToReportString(ref reportString, ", назначение: ", "Назначение: ", Category, string.Empty);
			}

			AddToReportString(ref reportString, ", количество этажей: ", "Количество этажей: ", CountFloor, string.Empty);

			// Floor is reported only for ItemType "2" and "4". Example: Name "Квартира", Area
			// "45", Category "жилое", empty CountFloor, ItemType "2" and Floor "3" yield
			// "Квартира, площадь 45 кв.м., назначение: жилое, этаж: 3".
			switch (ItemType)
			{
				case MOVABLE_ITEM_TYPE_2:
				case MOVABLE_ITEM_TYPE_4:
					AddToReportString(ref reportString, ", этаж: ", "этаж", Floor, string.Empty);
					break;
				default:
					break;
			}

			var addressStr = string.Empty;
			// Address may be null. The address is added only when Address exists and FullAddress
			// is non-empty, because AddToReportString drops an empty addressStr in either branch.
			if (Address != null && !string.IsNullOrEmpty(Address.FullAddress))
			{
				addressStr = Address.FullAddress;
			}

			if (!string.IsNullOrEmpty(addressStr))
			{

				AddToReportString(ref reportString, ", адрес (местонахождение): ", "Адрес (местонахождение): ", addressStr, string.Empty);
			}
			else
			{
				AddToReportString(ref reportString, ", адрес (местонахождение): ", "Адрес (местонахождение): ", addressStr, string.Empty);
			}

			if (!string.IsNullOrEmpty(CadastralNumber))
			{
				AddToReportString(ref reportString, ", кадастровый (условный) номер: ", "Кадастровый (условный) номер: ", CadastralNumber, string.Empty);
			}

			if (!string.IsNullOrEmpty(Description))
			{
				AddToReportString(ref reportString, ", ", "", Description, string.Empty);
			}

			// The ownership text passed in is never empty, so it is always appended for codes "0"
			// to "2". For "1" the inherited OwnershipAmount is inlined, so "1/3" gives ", вид
			// собственности: долевая, размер доли: 1/3.".
			switch (OwnershipType)
			{
				case "0":
					AddToReportString(ref reportString, ", вид собственности: ", "Вид собственности:", "индивидуальная.", string.Empty);
					break;
				case "1":
					AddToReportString(ref reportString, ", вид собственности: ", "Вид собственности:", "долевая, размер доли: " + OwnershipAmount + ".", string.Empty);
					break;
				case "2":
					AddToReportString(ref reportString, ", вид собственности: ", "Вид собственности:", "совместная.", string.Empty);
					break;
			}
			return reportString.ToString();
		}
	}
}
