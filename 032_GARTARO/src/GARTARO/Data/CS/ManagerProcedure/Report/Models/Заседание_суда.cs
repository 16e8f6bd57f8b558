using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	/// <summary>
	/// Заседание суда
	/// </summary>
	public class Заседание_суда
	{
		/// <summary>
		/// Dates are nullable DateTime, but the hearing time is a separate string, so date and time
		/// are never combined here.
		/// </summary>
		bool иск_направлен;
		/// <summary>
		/// Назначено marks that a hearing was scheduled; Дата_заседания may still be null.
		/// </summary>
		bool назначено;
		Nullable<DateTime> дата_отправления_иска;
		Nullable<DateTime> дата_заседания;
		string время_заседания;
		string наименование_суда;
		string номер_дела;
		string примечание;

		/// <summary>
		///  Иск направлен, lawsuitIsSent
		/// </summary>
		public bool Иск_направлен { get => иск_направлен; set => иск_направлен = value; }

		/// <summary>
		/// Назначено, checkCaseAppointed
		/// </summary>
		public bool Назначено { get => назначено; set => назначено = value; }

		/// <summary>
		/// Дата отравления иска, lawsuitDateSent
		/// </summary>
		public Nullable<DateTime> Дата_отправления_иска { get => дата_отправления_иска; set => дата_отправления_иска = value; }

		/// <summary>
		/// Дата заседания, CaseMeetingDate
		/// </summary>
		public Nullable<DateTime> Дата_заседания { get => дата_заседания; set => дата_заседания = value; }
		/// <summary>
		/// Time as free text with no parsing or format check.
		/// </summary>
		public string Время_заседания { get => время_заседания; set => время_заседания = value; }

		/// <summary>
		/// Наименование суда, caseСourtName
		/// </summary>
		public string Наименование_суда { get => наименование_суда; set => наименование_суда = value; }

		/// <summary>
		/// Арбитражное дело №, CaseNumber
		/// </summary>
		public string Номер_дела { get => номер_дела; set => номер_дела = value; }

		/// <summary>
		/// Примечание, Comments
		/// </summary>
		public string Примечание { get => примечание; set => примечание = value; }
	}
}
