/*
 * Turns a combination of IEnumOptions flags into the paragraph text of an extension request.
 * FormatEnum gathers the ordinary reasons from GetReasons into one sentence. Option11 and Option12
 * each add their own paragraph, and the Option12 paragraph carries the user's free text.
 * Paragraphs are joined with blank lines, and all wording comes from StringTable.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Persistence;
using App.Resources;

namespace App.Dialogs2
{
	public class ExtensionReasonText : EnumTextBuilder<IEnumOptions>
	{
		protected override string FormatEnum(IEnumOptions value, string otherText = null, string separator = ", ")
		{
			// With no flags set, the main sentence gets the CnC fallback in place of a reason
			// list.
			bool flag = value == IEnumOptions.NoneOption;
			string result;
			if (flag)
			{
				result = string.Format(StringTable.Cnb(), StringTable.CnC());
			}
			else
			{
				string text = string.Empty;
				// Option12 alone yields only the free-text paragraph; blank or whitespace
				// otherText falls back to CnC.
				bool flag2 = value == IEnumOptions.Option12;
				if (flag2)
				{
					return string.Format(StringTable.Cnc(), string.IsNullOrWhiteSpace(otherText) ? StringTable.CnC() : otherText);
				}
				// When other flags are also set, the free-text paragraph is kept in text and
				// appended last.
				bool flag3 = value.HasFlag(IEnumOptions.Option12);
				if (flag3)
				{
					text = string.Format(StringTable.CnD(), string.IsNullOrWhiteSpace(otherText) ? StringTable.CnC() : otherText);
				}
				string text2 = string.Empty;
				// Option11 alone, and Option11 with Option12, use CnE in the Cnd template and skip
				// the reason sentence. Any other combination containing Option11 uses CnF instead
				// and keeps the reason sentence.
				bool flag4 = value == IEnumOptions.Option11;
				if (flag4)
				{
					return string.Format(StringTable.Cnd(), StringTable.CnE(), StringTable.Cne());
				}
				// This is an equality test, so Option11|Option12 together with any further flag
				// falls through to the general path below.
				bool flag5 = value == (IEnumOptions.Option11 | IEnumOptions.Option12);
				if (flag5)
				{
					text2 = string.Format(StringTable.Cnd(), StringTable.CnE(), StringTable.Cne());
					return text2 + Environment.NewLine + Environment.NewLine + text;
				}
				bool flag6 = value.HasFlag(IEnumOptions.Option11);
				if (flag6)
				{
					text2 = string.Format(StringTable.Cnd(), StringTable.CnF(), StringTable.Cne());
				}
				List<string> list = this.GetReasons(value);
				string text3 = string.Empty;
				// With two or more reasons the last one is split off so Cnf can precede it. For
				// example, reasons A, B, C with separator ", " give "A, B" + Cnf + "C". A single
				// reason is left in the list and joined on its own.
				bool flag7 = list.Count > 1;
				if (flag7)
				{
					text3 = list.Last<string>();
					list.Remove(text3);
				}
				string text4 = string.Join(separator, list);
				bool flag8 = !string.IsNullOrEmpty(text3);
				if (flag8)
				{
					text4 = text4 + StringTable.Cnf() + text3;
				}
				// With no reasons, text4 is empty and the sentence gets the same CnC fallback as
				// the NoneOption branch.
				text4 = string.Format(StringTable.Cnb(), string.IsNullOrEmpty(text4) ? StringTable.CnC() : text4);
				bool flag9 = !string.IsNullOrEmpty(text2);
				if (flag9)
				{
					// Paragraph order is the reason sentence, then the Option11 paragraph, then
					// the free-text paragraph.
					text4 = text4 + Environment.NewLine + Environment.NewLine + text2;
				}
				bool flag10 = !string.IsNullOrEmpty(text);
				if (flag10)
				{
					text4 = text4 + Environment.NewLine + Environment.NewLine + text;
				}
				result = text4;
			}
			return result;
		}

		/// <summary>
		/// Adds one phrase per set flag in the fixed order Option2, Option3, then Option5 through
		/// Option10; this order becomes the order within the joined sentence.
		/// </summary>
		private List<string> GetReasons(IEnumOptions value)
		{
			List<string> list = new List<string>();
			bool flag = value.HasFlag(IEnumOptions.Option2);
			if (flag)
			{
				list.Add(StringTable.CnG());
			}
			bool flag2 = value.HasFlag(IEnumOptions.Option3);
			if (flag2)
			{
				list.Add(StringTable.Cng());
			}
			bool flag3 = value.HasFlag(IEnumOptions.Option5);
			if (flag3)
			{
				list.Add(StringTable.CnH());
			}
			bool flag4 = value.HasFlag(IEnumOptions.Option6);
			if (flag4)
			{
				list.Add(StringTable.Cnh());
			}
			bool flag5 = value.HasFlag(IEnumOptions.Option7);
			if (flag5)
			{
				list.Add(StringTable.CnI());
			}
			bool flag6 = value.HasFlag(IEnumOptions.Option8);
			if (flag6)
			{
				list.Add(StringTable.Cni());
			}
			bool flag7 = value.HasFlag(IEnumOptions.Option9);
			if (flag7)
			{
				list.Add(StringTable.CnJ());
			}
			bool flag8 = value.HasFlag(IEnumOptions.Option10);
			if (flag8)
			{
				list.Add(StringTable.Cnj());
			}
			return list;
		}

		private const string IncompleteMeasuresTemplate = "До настоящего времени не все мероприятия конкурсного производства, предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены в связи с {0}.";

		private const string RequestTemplate = "{0} заявлением прошу продлить срок конкурсного производства в связи с {1}.";

		private const string IncompleteMeasuresListTemplate = "До настоящего времени не все мероприятия процедуры конкурсного производства, предусмотренные Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены, а именно: {0}.";

		private const string AdditionalReasonTemplate = "Кроме того, необходимость продления срока конкурсного производства обусловлена тем, что {0}.";

		private const string AlsoDueTo = ", а также в связи с ";

		private const string Hereby = "Настоящим";

		private const string AlsoHereby = "Также настоящим";

		private const string Blank = "____________________________________";

		private const string ReasonPropertyLocation = "возникновением трудностей по установлению местонахождения имущества должника и принадлежащих ему материальных ценностей";

		private const string ReasonPropertyRecovery = "необходимостью принятия мер, направленных на поиск, выявление и возврат имущества должника, находящегося у третьих лиц";

		private const string ReasonAuction = "необходимостью организации и проведения торгов по продаже имущества должника";

		private const string ReasonRepeatAuction = "необходимостью проведения повторных торгов по продаже имущества должника";

		private const string ReasonRemoteValuation = "увеличением времени, необходимого для проведения оценки и организации торгов по продаже имущества должника в связи с его территориальной отдаленностью";

		private const string ReasonDisputeTransactions = "наличием оснований для оспаривания сделок должника";

		private const string ReasonSubsidiaryLiability = "наличием оснований для привлечения контролирующих должника лиц к субсидиарной ответственности";

		private const string ReasonSettlement = "необходимостью завершения расчетов с кредиторами";

		private const string ReasonDischarge = "подачей в Арбитражный суд ходатайства об освобождении конкурсного управляющего от исполнения возложенных на него обязанностей в деле о банкротстве";
	}
}
