/*
 * Describes a vehicle or other movable asset in personal-property sale records. Newtonsoft
 * attributes map each detail to a JSON key, and the class renders the details as Russian report
 * text. GetReportString and GetInventoryReportyString both start from Name, or a placeholder, and
 * pass each detail through GetText. GetText yields a labelled fragment only for a non-empty value,
 * so absent details leave no trace. The report version picks its detail set by ItemType and ends
 * with ownership wording chosen by OwnershipType. The inventory version always lists every detail,
 * and GetItemTypeText turns the ItemType code into a category heading.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Sale, price and mortgage fields come from PersonalPropertySale, and Name, ItemType,
    /// Description, OwnershipType and OwnershipAmount used below come from further up that chain.
    /// </summary>
    public class MovableItem : PersonalPropertySale, IReportable
    {
		/// <summary>
		/// ItemType codes: in GetReportString, codes "0" to "3" get the full vehicle detail list
		/// and "4" to "6" get only the identification number, while GetItemTypeText maps each code
		/// to a category name.
		/// </summary>
		public const string MOVABLE_ITEM_TYPE_0 = "0";

		public const string MOVABLE_ITEM_TYPE_1 = "1";

		public const string MOVABLE_ITEM_TYPE_2 = "2";

		public const string MOVABLE_ITEM_TYPE_3 = "3";

		public const string MOVABLE_ITEM_TYPE_4 = "4";

		public const string MOVABLE_ITEM_TYPE_5 = "5";

		public const string MOVABLE_ITEM_TYPE_6 = "6";

		/// <summary>
		/// Модель
		/// </summary>
		[JsonProperty("model")]
		public string VehicleModel { get; set; }

		/// <summary>
		/// Марка
		/// </summary>
		[JsonProperty("marka")]
		public string VehicleBrand { get; set; }

		/// <summary>
		/// Номер идентификационный
		/// </summary>
		[JsonProperty("identification_number")]
		public string VehicleNumber { get; set; }

		/// <summary>
		/// Серия и номер ПТС или ПСМ
		/// </summary>
		[JsonProperty("pts")]
		public string VehiclePassport { get; set; }

		/// <summary>
		/// Цвет
		/// </summary>
		[JsonProperty("color")]
		public string Color { get; set; }

		/// <summary>
		/// Регистрационный знак
		/// </summary>
		[JsonProperty("gos_number")]
		public string GosRegNumber { get; set; }

		/// <summary>
		/// Изготовитель (страна)
		/// </summary>
		[JsonProperty("country")]
		public string ManufacturerContry { get; set; }

		/// <summary>
		/// Модель двигателя
		/// </summary>
		[JsonProperty("model_engine")]
		public string EngineModel { get; set; }

		/// <summary>
		/// Тип двигателя
		/// </summary>
		[JsonProperty("type_engine")]
		public string EngineType { get; set; }

		/// <summary>
		/// Рабочий объем двигателя
		/// </summary>
		[JsonProperty("volume_engine")]
		public string EngineVolume { get; set; }

		/// <summary>
		/// Мощность двигателя
		/// </summary>
		[JsonProperty("power_engine")]
		public string EnginePower { get; set; }

		/// <summary>
		/// Номер двигателя
		/// </summary>
		[JsonProperty("engine_number")]
		public string EngineNumber { get; set; }

		/// <summary>
		/// Номер шасси (рамы)
		/// </summary>
		[JsonProperty("chassis_number")]
		public string ChassisNumber { get; set; }

		/// <summary>
		/// Номер кузова/кабины
		/// </summary>
		[JsonProperty("body_number")]
		public string BodyNumber { get; set; }

		/// <summary>
		/// Разрешенная максимальная масса
		/// </summary>
		[JsonProperty("max_massa")]
		public string MaxMassa { get; set; }

		/// <summary>
		/// Масса без нагрузки
		/// </summary>
		[JsonProperty("massa")]
		public string Massa { get; set; }

		/// <summary>
		/// Экологический класс
		/// </summary>
		[JsonProperty("ecological_class")]
		public string EcologicalClass { get; set; }

		/// <summary>
		/// Организация-изготовитель ТС
		/// </summary>
		[JsonProperty("organization_manufacturer")]
		public string ManufacturerOrganization { get; set; }

		/// <summary>
		/// Год изготовления
		/// </summary>
		[JsonProperty("year")]
		public string MadeYear { get; set; }

		/// <summary>
		/// Вид собственности
		/// </summary>
		[JsonProperty("vid")]
		public string OwnershipKind { get; set; }

		/// <summary>
		/// A new item defaults to code "0" with ownership type "0", and every detail is empty, so
		/// GetText skips each one until it is set, for example during deserialization.
		/// </summary>
		public MovableItem()
		{
			this.Name = "Легковой автомобиль";
			this.ItemType = MOVABLE_ITEM_TYPE_0;
			this.VehicleModel = string.Empty;
			this.VehicleBrand = string.Empty;
			this.VehicleNumber = string.Empty;
			this.VehiclePassport = string.Empty;
			this.Color = string.Empty;
			this.GosRegNumber = string.Empty;
			this.ManufacturerContry = string.Empty;
			this.EngineModel = string.Empty;
			this.EngineType = string.Empty;
			this.EngineVolume = string.Empty;
			this.EnginePower = string.Empty;
			this.EngineNumber = string.Empty;
			this.ChassisNumber = string.Empty;
			this.BodyNumber = string.Empty;
			this.MaxMassa = string.Empty;
			this.Massa = string.Empty;
			this.EcologicalClass = string.Empty;
			this.ManufacturerOrganization = string.Empty;
			this.MadeYear = string.Empty;
			// Neither report method reads OwnershipKind; the ownership wording in GetReportString
			// comes from OwnershipType alone.
			this.OwnershipKind = "Индивидуальная";
			this.OwnershipType = "0";
		}

		/// <summary>
		/// Builds one labelled fragment: the builder is only read, to decide whether the fragment
		/// opens with ", " plus the label as given or with the label capitalized, and the caller
		/// appends the result.
		/// </summary>
		private string GetText(string _CourtHearingTime, string _String, StringBuilder _Builder, string suffix = "")
		{
			var finalText = _Builder.ToString();
			var text1 = string.Empty;
			// This is computed before the value check, so the label must never be empty, because
			// First throws on an empty string; every caller here passes a non-empty label.
			var newText = _CourtHearingTime.First().ToString().ToUpper() + _CourtHearingTime.Substring(1);
			if (!string.IsNullOrEmpty(_String))
			{
				// Example: with the builder holding "Легковой автомобиль", label "рабочий объем
				// двигателя, куб. см: " and value "1600" give ", рабочий объем двигателя, куб. см:
				// 1600".
				text1 += !string.IsNullOrEmpty(finalText) ? ", " + _CourtHearingTime : newText;
				text1 += _String;
				if (!string.IsNullOrEmpty(suffix))
				{
					text1 += suffix;
				}
			}
			// An empty or null value returns an empty string, which the caller's Append adds as
			// nothing.
			return text1;
		}

		public string GetReportString()
		{
			var _Builder = new StringBuilder();
			// After this line the builder is never empty, so every later GetText call takes the ",
			// " branch and the capitalized label form is not produced here.
			_Builder.Append(string.IsNullOrEmpty(this.Name) ? "Наименование не указано" : this.Name);
			_Builder.Append(this.GetText("марка: ", this.VehicleBrand, _Builder));
			_Builder.Append(this.GetText("модель: ", this.VehicleModel, _Builder));
			_Builder.Append(this.GetText("год изготовления: ", this.MadeYear, _Builder, " г.в."));
			// Passenger cars, trucks, motorcycles and farm machinery get the full registration and
			// engine details. Every other code shares one generic line.
			switch (this.ItemType)
			{
				case MOVABLE_ITEM_TYPE_0:
				case MOVABLE_ITEM_TYPE_1:
				case MOVABLE_ITEM_TYPE_2:
				case MOVABLE_ITEM_TYPE_3:
					_Builder.Append(this.GetText("цвет: ", this.Color, _Builder));
					_Builder.Append(this.GetText("VIN: ", this.VehicleNumber, _Builder));
					_Builder.Append(this.GetText("ПТС: ", this.VehiclePassport, _Builder));
					_Builder.Append(this.GetText("г/н: ", this.GosRegNumber, _Builder));
					_Builder.Append(this.GetText("изготовитель (страна): ", this.ManufacturerContry, _Builder));
					_Builder.Append(this.GetText("модель двигателя: ", this.EngineModel, _Builder));
					_Builder.Append(this.GetText("тип двигателя: ", this.EngineType, _Builder));
					_Builder.Append(this.GetText("двигатель №: ", this.EngineNumber, _Builder));
					_Builder.Append(this.GetText("мощность двигателя, л. с. (кВт): ", this.EnginePower, _Builder));
					_Builder.Append(this.GetText("рабочий объем двигателя, куб. см: ", this.EngineVolume, _Builder));
					_Builder.Append(this.GetText("шасси (рама) №: ", this.ChassisNumber, _Builder));
					_Builder.Append(this.GetText("кузов №: ", this.BodyNumber, _Builder));
					_Builder.Append(this.GetText("экологический класс: ", this.EcologicalClass, _Builder));
					_Builder.Append(this.GetText("разрешенная максимальная масса: ", this.MaxMassa, _Builder));
					_Builder.Append(this.GetText("масса без нагрузки: ", this.Massa, _Builder));
					_Builder.Append(this.GetText("организация-изготовитель ТС: ", this.ManufacturerOrganization, _Builder));
					break;
				// This branch covers codes "4" to "6" and also any unrecognised or null ItemType,
				// all of which show only the identification number.
				default:
					_Builder.Append(this.GetText("идентификационный номер: ", this.VehicleNumber, _Builder));
					break;
			}
			if (!string.IsNullOrEmpty(this.Description))
			{
				// The builder already holds at least the name or placeholder, so this check always
				// passes and Description is always joined with ", ".
				if (_Builder.ToString() != string.Empty)
				{
					_Builder.Append(", ");
				}
				_Builder.Append(this.Description);
			}

			// Ownership wording is appended last. Any OwnershipType other than "0", "1" or "2"
			// adds nothing.
			switch (this.OwnershipType)
			{
				case "0":
					_Builder.Append(this.GetText("вид собственности: ", "индивидуальная.", _Builder));
					break;
				case "1":
					if (!string.IsNullOrEmpty(this.OwnershipAmount))
					{
						// The GetText result is used as the format string and the share fills {0}:
						// OwnershipAmount "1/2" appends ", вид собственности: долевая, размер доли
						// 1/2.".
						_Builder.AppendFormat(this.GetText("вид собственности: долевая, ", "размер доли {0}.", _Builder), this.OwnershipAmount);
					}
					else
					{
						_Builder.Append(this.GetText("вид собственности: ", "долевая.", _Builder));
					}
					break;
				case "2":
					_Builder.Append(this.GetText("вид собственности: ", "совместная.", _Builder));
					break;
			}
			return _Builder.ToString();
		}
		/// <summary>
		/// Lists every vehicle detail regardless of ItemType and adds no ownership text, unlike
		/// GetReportString.
		/// </summary>
		public string GetInventoryReportyString()
		{
			var _Builder = new StringBuilder();
			_Builder.Append(string.IsNullOrEmpty(this.Name) ? "Наименование не указано" : this.Name);
			_Builder.Append(this.GetText("марка: ", this.VehicleBrand, _Builder));
			_Builder.Append(this.GetText("модель: ", this.VehicleModel, _Builder));
			_Builder.Append(this.GetText("год изготовления: ", this.MadeYear, _Builder, " г.в."));
			_Builder.Append(this.GetText("цвет: ", this.Color, _Builder));
			_Builder.Append(this.GetText("VIN: ", this.VehicleNumber, _Builder));
			_Builder.Append(this.GetText("ПТС: ", this.VehiclePassport, _Builder));
			_Builder.Append(this.GetText("г/н: ", this.GosRegNumber, _Builder));
			_Builder.Append(this.GetText("изготовитель (страна): ", this.ManufacturerContry, _Builder));
			_Builder.Append(this.GetText("модель двигателя: ", this.EngineModel, _Builder));
			_Builder.Append(this.GetText("тип двигателя: ", this.EngineType, _Builder));
			_Builder.Append(this.GetText("двигатель №: ", this.EngineNumber, _Builder));
			_Builder.Append(this.GetText("мощность двигателя, л. с. (кВт): ", this.EnginePower, _Builder));
			_Builder.Append(this.GetText("рабочий объем двигателя, куб. см: ", this.EngineVolume, _Builder));
			_Builder.Append(this.GetText("шасси (рама) №: ", this.ChassisNumber, _Builder));
			_Builder.Append(this.GetText("кузов №: ", this.BodyNumber, _Builder));
			_Builder.Append(this.GetText("экологический класс: ", this.EcologicalClass, _Builder));
			_Builder.Append(this.GetText("разрешенная максимальная масса: ", this.MaxMassa, _Builder));
			_Builder.Append(this.GetText("масса без нагрузки: ", this.Massa, _Builder));
			_Builder.Append(this.GetText("организация-изготовитель ТС: ", this.ManufacturerOrganization, _Builder));

			if (!string.IsNullOrEmpty(this.Description))
			{
				if (_Builder.ToString() != string.Empty)
				{
					// Here Description is set off with ". " rather than the ", " used in
					// GetReportString.
					_Builder.Append(". ");
				}
				_Builder.Append(this.Description);
			}

			return _Builder.ToString();
		}

		/// <summary>
		/// Returns the plural Russian category name for the ItemType code, or an empty string for
		/// any unknown or null code.
		/// </summary>
		public string GetItemTypeText()
		{
			switch (this.ItemType)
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
