/*
 * Builds a Russian notification text naming dependents who have reached age 18 or 23 and are
 * marked for a notice at that age, followed by a fixed instruction on excluding a dependent from
 * the living wage calculation. The public GetText filters the dependents and sorts the qualifying
 * names into two lists by the age threshold set on each. The private GetText then picks one of
 * five message templates, depending on which lists have names and how many. The result is null
 * when nobody qualifies.
 */
using log4net;
using System;
using System.Linq;
using System.Text;
using OBVEVO.Common;
using GARTARO.Domain;
using System.Collections.Generic;
using OBVEVO.Domain.DebtorFamily;

namespace GARTARO.Data.CS.LivingWage.DependentNotification
{
	public class DependentNotifyTextBuilder
	{
		private static ILog _log = LogManager.GetLogger(typeof(DependentNotifyTextBuilder));

		public string GetText(IEnumerable<DebtorFamilyModel> dependents)
		{
			// Only dependents for which IsDependentType() returns true go on to the age check.
			dependents = dependents.Where((DebtorFamilyModel x) => x.IsDependentType());
			List<string> eighteenYears = new List<string>();
			List<string> twentyThreeYears = new List<string>();
			GetDependentsReachAge(eighteenYears, twentyThreeYears, dependents);
			return GetText(eighteenYears, twentyThreeYears);
		}

		/// <summary>
		/// Fills the two lists passed in by the caller. A dependent qualifies only with living wage
		/// type Full or Half, a ReachAgeNotify other than NoNotify, a passport, and a birth date on
		/// that passport.
		/// </summary>
		private void GetDependentsReachAge(List<string> eighteenYearsNames, List<string> twentyThreeYearsNames, IEnumerable<DebtorFamilyModel> dependents)
		{
			if (dependents == null || !dependents.Any())
			{
				return;
			}
			LivingWageTypes dependent = LivingWageTypes.Full;
			LivingWageTypes participant = LivingWageTypes.Half;
			NotificationReachAge eighteenYears = NotificationReachAge.Age18;
			NotificationReachAge twentyThreeYears = NotificationReachAge.Age23;
			NotificationReachAge none = NotificationReachAge.NoNotify;
			foreach (DebtorFamilyModel dependent2 in dependents)
			{
				if ((dependent2.LivingWageType == dependent || dependent2.LivingWageType == participant) && dependent2.ReachAgeNotify != none && dependent2.Passport != null)
				{
					if (dependent2.Passport.BirthDate.HasValue)
					{
						// Age is counted up to today's date on the local clock.
						int age = GetAge(dependent2.Passport.BirthDate.Value, DateTime.Now);
						// Anyone under 18 is skipped. A dependent marked Age18 goes to the 18 list
						// from age 18 on. A dependent marked Age23 goes to the 23 list only from
						// age 23, so a 20-year-old marked Age23 is left out.
						if (age < 18)
						{
							continue;
						}
						if (age >= 18 && dependent2.ReachAgeNotify == eighteenYears)
						{
							eighteenYearsNames.Add(StringUtils.FullName(dependent2.Firstname, dependent2.Middlename, dependent2.Lastname));
						}
						else if (age >= 23 && dependent2.ReachAgeNotify == twentyThreeYears)
						{
							twentyThreeYearsNames.Add(StringUtils.FullName(dependent2.Firstname, dependent2.Middlename, dependent2.Lastname));
						}
					}
				}
			}
		}

		/// <summary>
		/// When both lists have names, the 23 list is appended to the 18 list (the caller's list is
		/// changed) and one combined message is produced. A single name in only one list gets
		/// singular wording, several names get plural wording joined with ", ". If both lists are
		/// empty, the result is null.
		/// </summary>
		private string GetText(List<string> eighteenYearsNames, List<string> twentyThreeYearsNames)
		{
			bool hasEighteenYears = eighteenYearsNames.Any();
			bool hasTwentyThreeYears = twentyThreeYearsNames.Any();
			if (hasEighteenYears & hasTwentyThreeYears)
			{
				eighteenYearsNames.AddRange(twentyThreeYearsNames);
				return GetBothAge(eighteenYearsNames);
			}
			if (hasEighteenYears && !hasTwentyThreeYears)
			{
				if (eighteenYearsNames.Count == 1)
				{
					return GetEighteenYearsOne(eighteenYearsNames[0]);
				}
				return GetEighteenYearsMany(eighteenYearsNames);
			}
			if (!hasEighteenYears & hasTwentyThreeYears)
			{
				if (twentyThreeYearsNames.Count == 1)
				{
					return GetTwentyThreeYearsOne(twentyThreeYearsNames[0]);
				}
				return GetTwentyThreeYearsMany(twentyThreeYearsNames);
			}
			return null;
		}

		private string GetEighteenYearsOne(string name)
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.AppendFormat("Иждивенец {0} достиг 18-ти летнего возраста.", name).AppendLine().AppendLine();
			stringBuilder.Append(GetHelpText());
			return stringBuilder.ToString();
		}

		private string GetEighteenYearsMany(IEnumerable<string> nameList)
		{
			StringBuilder stringBuilder = new StringBuilder();
			string names = string.Join(", ", nameList);
			stringBuilder.AppendFormat("Иждивенцы {0} достигли 18-ти летнего возраста.", names).AppendLine().AppendLine();
			stringBuilder.Append(GetHelpText());
			return stringBuilder.ToString();
		}

		private string GetTwentyThreeYearsOne(string name)
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.AppendFormat("Иждивенец {0} достиг 23-х летнего возраста.", name).AppendLine().AppendLine();
			stringBuilder.Append(GetHelpText());
			return stringBuilder.ToString();
		}

		private string GetTwentyThreeYearsMany(IEnumerable<string> nameList)
		{
			StringBuilder stringBuilder = new StringBuilder();
			string names = string.Join(", ", nameList);
			stringBuilder.AppendFormat("Иждивенцы {0} достигли 23-х летнего возраста.", names).AppendLine().AppendLine();
			stringBuilder.Append(GetHelpText());
			return stringBuilder.ToString();
		}

		private string GetBothAge(IEnumerable<string> nameList)
		{
			StringBuilder stringBuilder = new StringBuilder();
			string names = string.Join(", ", nameList);
			stringBuilder.AppendFormat("Иждивенцы {0} достигли 18-ти и 23-х летнего возраста.", names).AppendLine().AppendLine();
			stringBuilder.Append(GetHelpText());
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Every template appends this text after a blank line.
		/// </summary>
		private string GetHelpText()
		{
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append("Для расчета прожиточного минимума без учета иждивенца нажмите на кнопку «Открыть данные об иждивенцах», ");
			stringBuilder.Append("откройте карточку иждивенца и установите отметку «Не выплачивается».");
			return stringBuilder.ToString();
		}

		/// <summary>
		/// Parses with the current culture and returns null when the text is not a date.
		/// </summary>
		private DateTime? TryParseDate(string value)
		{
			DateTime result = default(DateTime);
			if (DateTime.TryParse(value, out result))
			{
				return result;
			}
			return null;
		}

		/// <summary>
		/// Counts whole years between the two dates, ignoring the time of day. On the day before
		/// the 18th birthday the year difference is 18, but birth plus 18 years is one day ahead,
		/// so TotalDays is 1 and the result is 17. On the birthday itself TotalDays is 0 and the
		/// result is 18. A 29 February birth moves to 28 February in non-leap years under AddYears.
		/// </summary>
		private static int GetAge(DateTime birthDate, DateTime date)
		{
			DateTime birth = birthDate.Date;
			DateTime current = date.Date;
			int age = current.Year - birth.Year;
			if ((int)(birth.AddYears(age) - current).TotalDays <= 0)
			{
				return age;
			}
			return age - 1;
		}
	}
}
