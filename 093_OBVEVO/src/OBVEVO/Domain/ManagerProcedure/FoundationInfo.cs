using Newtonsoft.Json;
using OBVEVO.Domain.ManagerProcedure;

namespace OBVEVO.Domain.ManagerProcedure {
	/// <summary>
	/// Describes the court document on which a procedure was based, with its type name in several
	/// grammatical cases.
	/// </summary>
	public class FoundationInfo {
		/// <summary>
		/// Тип документа, в котром был предоставлен процедуру
		/// </summary>
		[JsonProperty("типДокумента")]
		public DocumentOnInproductionProcedure FoundationType {
			get => foundationType;
			set => foundationType = value;
		}

		/// <summary>
		/// Текст именительного падежа типа решения
		/// </summary>
		[JsonProperty("видОпределенияИмПадеж")]
		public string FoundationTypeTextNominative {
			get => foundationTypeTextNominative;
			set => foundationTypeTextNominative = value;
		}

		/// <summary>
		/// Текст родительного падежа типа решения
		/// </summary>
		[JsonProperty("видОпределенияРодПадеж")]
		public string FoundationTypeTextGenitive {
			get => foundationTypeTextGenitive;
			set => foundationTypeTextGenitive = value;
		}

		/// <summary>
		/// Текст творительного падежа типа решения
		/// </summary>
		[JsonProperty("видОпределенияТворитПадеж")]
		public string FoundationTypeTextAblative {
			get => foundationTypeTextAblative;
			set => foundationTypeTextAblative = value;
		}

		/// <summary>
		/// Название суда, в котром был предоставлен процедуру
		/// </summary>
		[JsonProperty("наименованиеСуда")]
		public string CourtName {
			get => courtName;
			set => courtName = value;
		}

		/// <summary>
		/// Название суда, в котром был предоставлен процедуру, в родительном падеже
		/// </summary>
		[JsonProperty("наименованиеСудаРодПадеж")]
		public string CourtNameGenitive {
			get => courtNameGenitive;
			set => courtNameGenitive = value;
		}

		DocumentOnInproductionProcedure foundationType;
		string foundationTypeTextNominative;
		string foundationTypeTextGenitive;
		string foundationTypeTextAblative;
		string courtName;
		string courtNameGenitive;
	}
}
