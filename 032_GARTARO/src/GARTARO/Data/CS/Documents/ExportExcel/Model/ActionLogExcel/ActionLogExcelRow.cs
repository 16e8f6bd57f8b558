using System;
using OBVEVO.Data;

namespace GARTARO.Data.CS.Documents.ExportExcel.Model.ActionLogExcel
{
	/// <summary>
	/// Строка-запись журнала действий для экспорта в Excel
	/// </summary>
	public class ActionLogExcelRow : IExportExcelRow
	{
		/// <summary>
		/// Время действия
		/// </summary>
		public DateTime RecordDate { get; set; }

		/// <summary>
		/// Наименование должника
		/// </summary>
		public string DebtorName { get; set; }

		/// <summary>
		///Наименование процедуры
		/// </summary>
		public string ProcedureName { get; set; }

		/// <summary>
		/// Наименование раздела
		/// </summary>
		public string SectionName { get; set; }

		/// <summary>
		/// Наименование события (действия)
		/// </summary>
		public string ActionName { get; set; }

		/// <summary>
		/// Наименование пользователя
		/// </summary>
		public string UserName { get; set; }

		/// <summary>
		/// Описание действия
		/// </summary>
		public string Description { get; set; }

		/// <summary>
		/// Создание инстанса
		/// </summary>
		/// <param name="row">Строка-запись журнала</param>
		public ActionLogExcelRow(LogsDS.LogsRow row)
		{
			// Only the date column is read without a null check; every text column falls back to
			// an empty string when null.
			RecordDate = row.date_change;
			DebtorName = row.Is_debtor_nameNull() ? string.Empty : row._debtor_name;
			ProcedureName = row.Is_procedure_nameNull() ? string.Empty : row._procedure_name;
			SectionName = row.Isname_sectionNull() ? string.Empty : row.name_section;
			ActionName = row.Isact_eventNull() ? string.Empty : row.act_event;
			UserName = row.Is_user_nameNull() ? string.Empty : row._user_name;
			Description = row.IsdescriptionNull() ? string.Empty : row.description;
		}

		/// <summary>
		/// Вернуть массив ячеек
		/// </summary>
		public object[] GetExcelRow() => new object[]
		{
			RecordDate, DebtorName, ProcedureName, SectionName, ActionName, UserName, Description
		};
	}
}
