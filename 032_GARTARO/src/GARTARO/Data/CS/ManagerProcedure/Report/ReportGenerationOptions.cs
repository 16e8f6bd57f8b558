/*
 * Holds the options that control report generation, read from or written to JSON with Newtonsoft.
 * Each JsonProperty attribute maps an English JSON key to the Russian property name, so the key is
 * what must match.
 */
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report
{
	public class Параметры_генерации_отчета_АУ
	{
		private string Тип_процедуры_;
		private string Дата_печати_отчета_;
		private bool Расширенная_форма_;

		/// <summary>
		/// If a key is missing when the JSON is read, the property keeps its default: null for
		/// strings and false for flags.
		/// </summary>
		[JsonProperty(PropertyName = "name")]
		public string Тип_процедуры { get => Тип_процедуры_; set => Тип_процедуры_ = value; }
		[JsonProperty(PropertyName = "reportPrintDate")]
		public string Дата_печати_отчета { get => Дата_печати_отчета_; set => Дата_печати_отчета_ = value; }
		[JsonProperty(PropertyName = "isExtraDataNeeded")]
		public bool Расширенная_форма { get => Расширенная_форма_; set => Расширенная_форма_ = value; }

		bool должник_ип_;
		bool показать_раздел_иждивенцы_;
		bool показать_раздел_выплаты_ПМ_;
		/// <summary>
		/// These three flags only say whether the debtor is an individual entrepreneur and whether
		/// two sections are shown; this class does not act on them.
		/// </summary>
		[JsonProperty(PropertyName = "isIndividual")]
		public bool Должник_ИП { get => должник_ип_; set => должник_ип_ = value; }
		[JsonProperty(PropertyName = "showDependentsSection")]
		public bool Показать_раздел_иждивенцы { get => показать_раздел_иждивенцы_; set => показать_раздел_иждивенцы_ = value; }
		[JsonProperty(PropertyName = "showLivingWageSection")]
		public bool Показать_раздел_выплаты_ПМ { get => показать_раздел_выплаты_ПМ_; set => показать_раздел_выплаты_ПМ_ = value; }
	}
}
