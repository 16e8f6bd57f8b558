/*
 * Extension methods on BulletinTypes return, for each of the nine listed types, a code string used
 * by the controller and a Russian display name. Both methods use the same switch layout. Any other
 * enum value throws NotImplementedException, whose message includes the type's ToString(). Codes
 * mostly equal the enum member name, but not always. Because two types share a display name, a
 * name cannot be mapped back to a single type.
 */
using System;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Типы бюллетеней.
	/// </summary>
	public static class BulletinTypesHelper {
		/// <summary>
		/// Код бюллетеня для контроллера.
		/// </summary>
		/// <param name="type">Тип.</param>
		/// <returns>Код.</returns>
		public static string BulletinCode(this BulletinTypes type) {
			// Adding a BulletinTypes member requires a case here and in BulletineName. Without
			// one, callers get an exception.
			switch (type) { 
				case BulletinTypes.Bulletin1:
					return "Bulletin1";
				case BulletinTypes.Bulletin2:
					return "Bulletin2";
				case BulletinTypes.Bulletin3:
					return "Bulletin3";
				case BulletinTypes.Bulletin4:
					return "Bulletin4";
				case BulletinTypes.Bulletin5:
					return "Bulletin5";
				case BulletinTypes.BulletinUser:
					return "BulletinUser";
				case BulletinTypes.BulletinBuilder:
					// The code here is "Bulletin7", not the member name "BulletinBuilder".
					return "Bulletin7";
				case BulletinTypes.Bulletin8:
					return "Bulletin8";
				case BulletinTypes.Bulletin9:
					return "Bulletin9";
			}

			throw new NotImplementedException("Код для типа бюллетеней " + type.ToString() + " не реализован!");
		}

		/// <summary>
		/// Наименование типа бюллетеня.
		/// </summary>
		/// <param name="type">Тип.</param>
		/// <returns>Наименование.</returns>
		public static string BulletineName(this BulletinTypes type) {
			switch(type) {
				case BulletinTypes.Bulletin1:
					return "Бюллетень №1 (простой)";
				case BulletinTypes.Bulletin2:
					return "Бюллетень №2 (с вариантами решений)";
				case BulletinTypes.Bulletin3:
					return "Бюллетень по определению количественного состава комитета кредиторов";
				case BulletinTypes.Bulletin4:
					return "Бюллетень об избрании членов комитета кредиторов";
				case BulletinTypes.Bulletin5:
					return "Бюллетень о списании дебиторской задолженности должника";
				case BulletinTypes.BulletinUser:
					return "Пользовательская бюллетень";
				case BulletinTypes.BulletinBuilder:
					// This is the same text as Bulletin1, so the two types look identical when
					// shown by name.
					return "Бюллетень №1 (простой)";
				case BulletinTypes.Bulletin8:
					return "Бюллетень по дополнительным вопросам";
				case BulletinTypes.Bulletin9:
					return "Бюллетень по включению дополнительного вопроса";
			}

			throw new NotImplementedException("Наименование(описание) для типа " + type.ToString() + " не реализовано!");
		}
	}

}
