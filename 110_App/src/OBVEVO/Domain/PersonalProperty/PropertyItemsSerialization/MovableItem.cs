/*
 * Models a vehicle and produces two text forms of it: a report line that includes ownership and an
 * inventory line that leaves it out. Both start with the name, or a placeholder when it is empty.
 * Each parameter goes through AddParamToReportString, which returns a labelled fragment for the
 * caller to append instead of writing to the builder itself. The report line lists the full
 * vehicle data only for ItemType codes "0" to "3" and just the identification number for any other
 * code, while the inventory line always lists everything. The constructor presets a passenger car
 * with individual ownership.
 */
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public class MovableItem : PersonalPropertySale, IReportable
	{
		/// <summary>
		/// ItemType codes; GetReportString and GetItemTypeText switch on these values.
		/// </summary>
		public const string MOVABLE_ITEM_TYPE_0 = "0";	//Легковые автомобили
		public const string MOVABLE_ITEM_TYPE_1 = "1";	//Грузовые автомобили
		public const string MOVABLE_ITEM_TYPE_2 = "2";	//Мототранспортные средства
		public const string MOVABLE_ITEM_TYPE_3 = "3";	//Сельскохозяйственная техника
		public const string MOVABLE_ITEM_TYPE_4 = "4";	//Водный транспорт
		public const string MOVABLE_ITEM_TYPE_5 = "5";	//Воздушный транспорт
		public const string MOVABLE_ITEM_TYPE_6 = "6";	//Иные транспортные средства

		[JsonProperty("model")]
		public string VehicleModel { get; set; }
		
		[JsonProperty("marka")]
		public string VehicleBrand { get; set; }
		
		[JsonProperty("identification_number")]
		public string VehicleNumber { get; set; }
		
		[JsonProperty("pts")]
		public string VehiclePassport { get; set; }
		
		[JsonProperty("color")]
		public string Color { get; set; }
		
		[JsonProperty("gos_number")]
		public string GosRegNumber { get; set; }
		
		[JsonProperty("country")]
		public string ManufacturerContry { get; set; }
		
		[JsonProperty("model_engine")]
		public string EngineModel { get; set; }
		
		[JsonProperty("type_engine")]
		public string EngineType { get; set; }
		
		[JsonProperty("volume_engine")]
		public string EngineVolume { get; set; }
		
		[JsonProperty("power_engine")]
		public string EnginePower { get; set; }
		
		[JsonProperty("engine_number")]
		public string EngineNumber { get; set; }

		[JsonProperty("chassis_number")]
		public string ChassisNumber { get; set; }
		
		[JsonProperty("body_number")]
		public string BodyNumber { get; set; }
		
		[JsonProperty("max_massa")]
		public string MaxMassa { get; set; }
		
		[JsonProperty("massa")]
		public string Massa { get; set; }
		
		[JsonProperty("ecological_class")]
		public string EcologicalClass { get; set; }
		
		[JsonProperty("organization_manufacturer")]
		public string ManufacturerOrganization { get; set; }
		
		[JsonProperty("year")]
		public string MadeYear { get; set; }
		
		[JsonProperty("vid")]
		public string OwnershipKind { get; set; }

		public MovableItem()
		{
			// JSON keys that are absent keep these defaults, because Json.NET runs the constructor
			// before it populates properties.
			Name = "Легковой автомобиль";
			ItemType = MOVABLE_ITEM_TYPE_0;
			VehicleModel = string.Empty;
			VehicleBrand = string.Empty;
			VehicleNumber = string.Empty;
			VehiclePassport = string.Empty;
			Color = string.Empty;
			GosRegNumber = string.Empty;
			ManufacturerContry = string.Empty;
			EngineModel = string.Empty;
			EngineType = string.Empty;
			EngineVolume = string.Empty;
			EnginePower = string.Empty;
			EngineNumber = string.Empty;
			ChassisNumber = string.Empty;
			BodyNumber = string.Empty;
			MaxMassa = string.Empty;
			Massa = string.Empty;
			EcologicalClass = string.Empty;
			ManufacturerOrganization = string.Empty;
			MadeYear = string.Empty;
			OwnershipKind = "Индивидуальная";

			OwnershipType = "0";
		}
		
		private string AddParamToReportString(string prefix, string itemParam, StringBuilder sb, string postfix = "")
		{
			string retString = sb.ToString();
			string item = string.Empty;
			// prefix must be non-empty, since First() throws on an empty string. The capitalised
			// form is used only when sb is empty, which never happens in the callers here because
			// the name or placeholder is appended first.
			string first = prefix.First().ToString().ToUpper() + prefix.Substring(1);
			// An empty itemParam yields an empty fragment, so appending the result changes nothing
			// and the parameter is simply omitted.
			if (!string.IsNullOrEmpty(itemParam))
			{
				// Example: with sb holding "Легковой автомобиль", prefix "марка: " and itemParam
				// "A" return ", марка: A".
				item += (!string.IsNullOrEmpty(retString) ? ", " + prefix : first);
				item += itemParam;

				if (!string.IsNullOrEmpty(postfix))
				{
					item += postfix;
				}
			}
			return item;
		}

		public string GetReportString()
		{
			var s = new StringBuilder();
			// Starting with non-empty text guarantees that every later fragment takes the comma
			// form.
			s.Append(string.IsNullOrEmpty(Name) ? "Наименование не указано" : Name);
			
			s.Append(AddParamToReportString("марка: ", VehicleBrand, s));
			s.Append(AddParamToReportString("модель: ", VehicleModel, s));
			// The postfix " г.в." follows the year only when MadeYear is non-empty.
			s.Append(AddParamToReportString("год изготовления: ", MadeYear, s, " г.в."));

			// Codes "0" to "3" list the full road-vehicle data; "4" to "6" and any unknown code
			// fall to default and show only VehicleNumber as the identification number.
			switch (ItemType)
			{
				// Если собственность - легковая машина, грузовой, мото или сельскохоязйственный транспорт
				case MOVABLE_ITEM_TYPE_0:
				case MOVABLE_ITEM_TYPE_1:
				case MOVABLE_ITEM_TYPE_2:
				case MOVABLE_ITEM_TYPE_3:
					//цвет
					s.Append(AddParamToReportString("цвет: ", Color, s));
					//VIN
					s.Append(AddParamToReportString("VIN: ", VehicleNumber, s));
					//ПТС
					s.Append(AddParamToReportString("ПТС: ", VehiclePassport, s));
					//г/н
					s.Append(AddParamToReportString("г/н: ", GosRegNumber, s));
					//страна производитель
					s.Append(AddParamToReportString("изготовитель (страна): ", ManufacturerContry, s));
					//модель двигателя
					s.Append(AddParamToReportString("модель двигателя: ", EngineModel, s));
					//тип двигателя
					s.Append(AddParamToReportString("тип двигателя: ", EngineType, s));
					//номер двигателя
					s.Append(AddParamToReportString("двигатель №: ", EngineNumber, s));
					//мощность двигателя
					s.Append(AddParamToReportString("мощность двигателя, л. с. (кВт): ", EnginePower, s));
					//объем двигателя
					s.Append(AddParamToReportString("рабочий объем двигателя, куб. см: ", EngineVolume, s));
					//шасси (рама)
					s.Append(AddParamToReportString("шасси (рама) №: ", ChassisNumber, s));
					//кузов
					s.Append(AddParamToReportString("кузов №: ", BodyNumber, s));
					//экологический класс
					s.Append(AddParamToReportString("экологический класс: ", EcologicalClass, s));
					//разрешенная максимальная масса
					s.Append(AddParamToReportString("разрешенная максимальная масса: ", MaxMassa, s));
					//масса без нагрузки
					s.Append(AddParamToReportString("масса без нагрузки: ", Massa, s));
					//организация-производитель
					s.Append(AddParamToReportString("организация-изготовитель ТС: ", ManufacturerOrganization, s));
					break;
				// Если собственность - водный, воздушный или иной транспорт
				default:
					s.Append(AddParamToReportString("идентификационный номер: ", VehicleNumber, s));
					break;
			}

			if (!string.IsNullOrEmpty(Description))
			{
				// Always true here, because the builder starts with the name or placeholder, so
				// the description always follows a comma.
				if (s.ToString() != string.Empty)
				{
					s.Append(", ");
				}
				s.Append(Description);
			}

			// Codes other than "0", "1" and "2" add no ownership text.
			switch (OwnershipType)
			{
				case "0":
					s.Append(AddParamToReportString("вид собственности: ", "индивидуальная.", s));
					break;
				case "1":
					if (!string.IsNullOrEmpty(OwnershipAmount))
					{
						// The fragment carries a {0} placeholder that AppendFormat fills, so
						// OwnershipAmount "1/3" appends ", вид собственности: долевая, размер доли
						// 1/3."; without an amount only "долевая." is written.
						s.AppendFormat(AddParamToReportString("вид собственности: долевая, ", "размер доли {0}.", s), OwnershipAmount);
					}
					else
					{
						s.Append(AddParamToReportString("вид собственности: ", "долевая.", s));
					}
					break;
				case "2":
					s.Append(AddParamToReportString("вид собственности: ", "совместная.", s));
					break;
			}

			return s.ToString();
		}

		/// <summary>
		/// Возвращает описание ТС для отчета описи
		/// </summary>
		public string GetInventoryReportyString()
		{
			// Unlike GetReportString, this lists every vehicle parameter whatever ItemType is, and
			// it adds no ownership text.
			var s = new StringBuilder();
			s.Append(string.IsNullOrEmpty(Name) ? "Наименование не указано" : Name);

			s.Append(AddParamToReportString("марка: ", VehicleBrand, s));
			s.Append(AddParamToReportString("модель: ", VehicleModel, s));
			s.Append(AddParamToReportString("год изготовления: ", MadeYear, s, " г.в."));
			s.Append(AddParamToReportString("цвет: ", Color, s));
			s.Append(AddParamToReportString("VIN: ", VehicleNumber, s));
			s.Append(AddParamToReportString("ПТС: ", VehiclePassport, s));
			s.Append(AddParamToReportString("г/н: ", GosRegNumber, s));
			s.Append(AddParamToReportString("изготовитель (страна): ", ManufacturerContry, s));
			s.Append(AddParamToReportString("модель двигателя: ", EngineModel, s));
			s.Append(AddParamToReportString("тип двигателя: ", EngineType, s));
			s.Append(AddParamToReportString("двигатель №: ", EngineNumber, s));
			s.Append(AddParamToReportString("мощность двигателя, л. с. (кВт): ", EnginePower, s));
			s.Append(AddParamToReportString("рабочий объем двигателя, куб. см: ", EngineVolume, s));
			s.Append(AddParamToReportString("шасси (рама) №: ", ChassisNumber, s));
			s.Append(AddParamToReportString("кузов №: ", BodyNumber, s));
			s.Append(AddParamToReportString("экологический класс: ", EcologicalClass, s));
			s.Append(AddParamToReportString("разрешенная максимальная масса: ", MaxMassa, s));
			s.Append(AddParamToReportString("масса без нагрузки: ", Massa, s));
			s.Append(AddParamToReportString("организация-изготовитель ТС: ", ManufacturerOrganization, s));

			if (!string.IsNullOrEmpty(Description))
			{
				if (s.ToString() != string.Empty)
				{
					// The description is separated by a full stop here instead of the comma used
					// in the report line.
					s.Append(". ");
				}
				s.Append(Description);
			}
			
			return s.ToString();
		}

		/// <summary>
		/// Получить наименование типа собственности
		/// </summary>
		/// <returns>Наименование типа собственности</returns>
		public string GetItemTypeText()
		{
			// Returns an empty string for null or any code outside "0" to "6".
			switch (ItemType)
			{
				case MOVABLE_ITEM_TYPE_0:
					return "Легковые автомобили";

				case MOVABLE_ITEM_TYPE_1:
					return "Грузовые автомобили";

				case MOVABLE_ITEM_TYPE_2:
					return "Мототранспортные средства";

				case MOVABLE_ITEM_TYPE_3:
					return "Сельскохозяйственная техника";

				case MOVABLE_ITEM_TYPE_4:
					return "Водный транспорт";

				case MOVABLE_ITEM_TYPE_5:
					return "Воздушный транспорт";

				case MOVABLE_ITEM_TYPE_6:
					return "Иные транспортные средства";

				default:
					return string.Empty;
			}
		}
	}
}
