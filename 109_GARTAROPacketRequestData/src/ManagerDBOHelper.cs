/*
 * Turns one row of a data reader into a ManagerInfoDBModel, then fills that model's name
 * declensions. GetManagerCommonInfo walks every column of the current row and routes each value by
 * column name into the model and its passport, address and SRO parts. It maps database nulls to
 * empty strings, empty GUIDs, null dates, false or zero. FillManagerDeclension must run
 * afterwards, because it reads the DeclensionId, name parts, Sex and SRO names stored by the
 * parsing step. Both methods change the same model instance and keep no state of their own.
 */
using System;
using System.Data;
using System.Linq;
using Newtonsoft.Json;
using GARTARO.PacketRequest.Data.DBModel;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Data {
	internal static class ManagerDBOHelper {
		/// <summary>
		/// Распарсить ридер и создать объект типа ManagerInfoDBModel
		/// </summary>
		/// <param name="reader">ридер</param>
		/// <returns>Общие краткие данные об управляющем</returns>
		internal static ManagerInfoDBModel GetManagerCommonInfo(this IDataReader reader) {
			// Шапка
			var manInfo = new ManagerInfoDBModel();

			// Only the row the reader is already on is read, because Read is never called here, so
			// the caller must advance the reader first. Column names are matched exactly and
			// case-sensitively. A name not listed in the switch is ignored, and a column missing
			// from the query leaves the model's default value.
			for (int i = 0; i < reader.FieldCount; i++) {
				var colName = reader.GetName(i);

				// A failure while converting any column, such as a type mismatch in GetGuid or
				// GetString, is caught below and rethrown with the column name in the message.
				try {
					switch (colName) {
						#region Основная инфомация об управляющем
						// 1. Основная инфомация об управляющем
						// ------------------------------------
						//  UUID
						case "manager_id":
							manInfo.ManagerId = reader.IsDBNull(i) ? Guid.Empty : reader.GetGuid(i);
							break;
						//  Имя
						case "firstname":
							// A database null becomes an empty string rather than null, here and
							// in every other text column, so later IsNullOrEmpty checks treat
							// missing and empty values alike.
							manInfo.FirstName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Фамилия
						case "lastname":
							manInfo.LastName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Отчество
						case "middlename":
							manInfo.MiddleName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Пол
						case "sex":
							((PersonInfo)manInfo).Sex = !reader.IsDBNull(i) && reader.GetBoolean(i);
							break;
						#endregion

						#region Данные об адресах
						// 2. Данные об адресах
						// ------------------------------------
						//  Индекс юридического адреса
						case "a_index":
							manInfo.JuridicalAddress.индекс = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Субъект юридического адреса
						case "a_region":
							// Each region, city and street part of the juridical and home
							// addresses gets a fixed id of "0" next to the text read from the
							// column.
							manInfo.JuridicalAddress.субъект.id = "0";
							manInfo.JuridicalAddress.субъект.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  город юридического адреса
						case "a_city":
							manInfo.JuridicalAddress.город.id = "0";
							manInfo.JuridicalAddress.город.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Адрес (улица, дом)
						case "a_address":
							manInfo.JuridicalAddress.улица.id = "0";
							manInfo.JuridicalAddress.улица.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Субъект почтового адреса
						case "p_region":
						//  Город почтового адреса
						case "p_city_type":
						case "p_district":
						case "p_city":
						case "p_city_type2":
						case "p_city2":
						case "p_punkt_type":
						case "p_punkt":
						//  Адрес (улица, ...)
						case "p_address_type":
						case "p_address":
							// The postal address columns are recognised, but their values are
							// dropped and no part of the model changes.
							break;
						//  Индекс домашнего адреса
						case "h_index":
							manInfo.HomeAddress.индекс = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Субъект домашнего адреса
						case "h_region":
							manInfo.HomeAddress.субъект.id = "0";
							manInfo.HomeAddress.субъект.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  город домашнего адреса
						case "h_city":
							manInfo.HomeAddress.город.id = "0";
							manInfo.HomeAddress.город.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Адрес (улица, дом) домашнего адреса
						case "h_address":
							manInfo.HomeAddress.улица.id = "0";
							manInfo.HomeAddress.улица.text = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Корреспондентский адрес
						case "c_address":
							// The plain text fills полныйАдрес only while it is still empty. If
							// corresp_address_json came first and carried a full address, this
							// text is skipped. If the JSON comes later and is non-empty, it
							// replaces the whole CorrespondAddress object, including this text.
							if (string.IsNullOrEmpty(manInfo.CorrespondAddress.полныйАдрес))
								manInfo.CorrespondAddress.полныйАдрес = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Корреспондентский адрес из JSON
						case "corresp_address_json":
							// The deserialized object replaces the address as a whole instead of
							// merging into it.
							if (!reader.IsDBNull(i)) {
								var val = reader.GetString(i);
								if (!string.IsNullOrEmpty(val))
									manInfo.CorrespondAddress = JsonConvert.DeserializeObject<AddressModel>(val);
							}
							break;
						#endregion

						#region Данные о контактах
						// 3. Данные о контактах
						// ------------------------------------
						//  Телефон
						case "phone":
							manInfo.Phone = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Мобильный телефон
						case "celphone":
							manInfo.CellPhone = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Факс
						case "fax":
							manInfo.Fax = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Эл. почта
						case "email":
							manInfo.Email = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						#endregion

						#region Данные об документах
						// 4. Данные об документах
						// ------------------------------------
						// 4.1. Паспорт
						// ------------------------------------
						//  Серия
						case "passport_series":
							((PersonInfo)manInfo).Passport.Serial = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Номер
						case "passport_number":
							((PersonInfo)manInfo).Passport.Number = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Кем выдан
						case "passport_given":
							((PersonInfo)manInfo).Passport.GivenBy = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Дата выдачи
						case "passport_date":
							((PersonInfo)manInfo).Passport.GivenDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
							break;
						//  Код подразделения
						case "passport_code":
							((PersonInfo)manInfo).Passport.GivenCode = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Дата рождения
						case "date_birth":
							((PersonInfo)manInfo).Passport.BirthDate = reader.IsDBNull(i) ? (DateTime?)null : reader.GetDateTime(i);
							break;
						//  Место рождения
						case "place_birth":
							((PersonInfo)manInfo).Passport.BirthPlace = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						#endregion

						#region Сведения СРО АУ
						// 5. Сведения о СРО
						// ------------------------------------
						//  Полное наименование СРО АУ
						case "memberof":
							manInfo.SroFullName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Сокращенное наименование СРО АУ
						case "shortsro":
							manInfo.SroShortName = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Номер в реестре СРО АУ
						case "member_no":
							manInfo.Sro.Number = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Адрес СРО АУ
						case "sro_address":
							// The SRO address follows the same precedence: sro_address only fills
							// an empty full address, and a non-empty sro_address_json replaces the
							// whole Sro.Address.
							if (string.IsNullOrEmpty(manInfo.Sro.Address.полныйАдрес))
								manInfo.Sro.Address.полныйАдрес = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  ИНН СРО АУ
						case "sro_inn":
							manInfo.Sro.INN = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  ОГРН СРО АУ
						case "sro_ogrn":
							manInfo.Sro.OGRN = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  Корреспондентский адрес СРО АУ из JSON
						case "sro_address_json":
							if (!reader.IsDBNull(i)) {
								var val = reader.GetString(i);
								if (!string.IsNullOrEmpty(val))
									manInfo.Sro.Address = JsonConvert.DeserializeObject<AddressModel>(val);
							}
							break;
						//  Завесь код адреса, выбранного по умолчанию
						case "default_post_address":
							// A null column gives 0, which cannot be told apart from a stored 0.
							manInfo.AddressForBusinessType = reader.IsDBNull(i) ? (short)0 : reader.GetInt16(i);
							break;
						#endregion

						#region Прочее
						// 6. Прочие данные
						// ------------------------------------
						//  ИНН управляющего
						case "inn":
							((PersonInfo)manInfo).INN = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						//  СНИЛС управляющего
						case "snils":
							((PersonInfo)manInfo).SNILS = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						// Id склонения
						case "declension_id":
							manInfo.DeclensionId = reader.IsDBNull(i) ? Guid.Empty : reader.GetGuid(i);
							break;
						//  Иамги подписи
						case "sign_image":
							// GetValue is cast straight to a byte array, so a column of any other
							// type fails the cast and is reported through the catch. A present
							// image is also stored as Base64 text in ManagerSign. On null,
							// ManagerSign is left as it was.
							manInfo.SignImage = reader.IsDBNull(i) ? null : (Byte[])reader.GetValue(i);
							if (manInfo.SignImage != null)
								manInfo.ManagerSign = Convert.ToBase64String(manInfo.SignImage);
							break;
						// Данные для доступа к API РПСС
						case "rpss_api_id":
							manInfo.RpssApiId = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						case "rpss_api_token":
							manInfo.RpssApiToken = reader.IsDBNull(i) ? string.Empty : reader.GetString(i);
							break;
						#endregion
					}
				}
				catch (Exception excAll) {
					// The column name travels only in the message. The original exception type is
					// reachable only through InnerException, so a caller catching a specific
					// exception type will not match this one.
					throw new Exception("Ошибка при обработке поля \"" + colName + "\": " + excAll.Message, excAll);
				}
			}

			return manInfo;
		}

		/// <summary>
		/// Заполнить поля склонений для объекта типа ManagerInfoDBModel
		/// </summary>
		/// <param name="mInfo">Модель управляющего</param>
		/// <param name="decliner">Объект Склонятеля</param>
		internal static void FillManagerDeclension(this ManagerInfoDBModel mInfo, NameDeclension.Core.Interfaces.IDecliner<Declension<string>> decliner) {
			// Сначла смотрим по ИД
			if (mInfo.DeclensionId != Guid.Empty) {
				((PersonInfo)mInfo).FullNames = decliner.GetDeclension(mInfo.DeclensionId, false);
				((PersonInfo)mInfo).ShortNames = decliner.GetDeclension(mInfo.DeclensionId, true);
			}
			// Если ИД не указан другие ФИО
			else {
				// The non-empty name parts are joined with single spaces in surname, first name,
				// patronymic order. For example, LastName "A", FirstName "B" and an empty
				// MiddleName give "A B". If all three parts are empty, an empty string is still
				// passed to the decliner.
				var fullName = string.Join(" ", new[] { mInfo.LastName, mInfo.FirstName, mInfo.MiddleName }.Where(t => !string.IsNullOrEmpty(t)));
				// Sex is false when its column was null or absent, and false is read here as
				// female, so a manager with no stored sex is declined as a woman.
				var isFemale = !((PersonInfo)mInfo).Sex;
				((PersonInfo)mInfo).FullNames = decliner.GetDeclension(fullName, false, true, isFemale, false);
				((PersonInfo)mInfo).ShortNames = decliner.GetDeclension(fullName, true, true, isFemale, true);
			}

			// Выносим их в единую модель
			mInfo.Sro.FullNames.Nominative = mInfo.SroFullName;
			// The SRO names fill only the nominative case of Sro.FullNames and Sro.ShortNames.
			// This runs in both branches and depends on memberof and shortsro having been read by
			// GetManagerCommonInfo.
			mInfo.Sro.ShortNames.Nominative = mInfo.SroShortName;
		}
	}
}
