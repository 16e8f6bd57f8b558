using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace OBVEVO.Domain.ManagerProcedure {
	/// <summary>
	/// Properties are backed by explicit fields so that releaseText and procedureCourtName can
	/// default to empty strings.
	/// </summary>
	public class ManagerProcedureFinishModel {
		/// <summary>
		/// ИД процедуры
		/// </summary>
		[JsonProperty("manProcId")]
		public Guid ManProcId { get; set; }

		/// <summary>
		/// Выбранный статус
		/// </summary>
		[JsonProperty("status")]
		public ProcedureFinishStatus ProcedureFinishStatus {
			get => status;
			set => status = value;
		}

		/// <summary>
		/// Результат рассмотрения судебного акта
		/// </summary>
		[JsonProperty("courtAct")]
		public CourtAct CourtAct {
			get => courtAct;
			set => courtAct = value;
		}

		/// <summary>
		/// Дата судебного акта
		/// </summary>
		[JsonProperty("courtDate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime CourtDate {
			get => courtDate;
			set => courtDate = value;
		}

		/// <summary>
		/// Судебная инстанция
		/// </summary>
		[JsonProperty("courtName")]
		public string CourtName {
			get => courtName;
			set => courtName = value;
		}

		/// <summary>
		/// Название суда в котором проходила процедура
		/// </summary>
		[JsonProperty("procedureCourtName")]
		public string ProcedureCourtName {
			get => procedureCourtName;
			set => procedureCourtName = value;
		}

		/// <summary>
		/// Дата решения
		/// </summary>
		[JsonProperty("resolutionDate")]
		[JsonConverter(typeof(DateConverter))]
		public DateTime ResolutionDate {
			get => resolutionDate;
			set => resolutionDate = value;
		}

		/// <summary>
		/// Вид определения
		/// </summary>
		[JsonProperty("definitionType")]
		public Definition Definition {
			get => definition;
			set => definition = value;
		}

		/// <summary>
		/// Вид документа
		/// </summary>
		[JsonProperty("releaseType")]
		public ReleaseType ReleaseType {
			get => releaseType;
			set => releaseType = value;
		}

		/// <summary>
		/// Текст выезда
		/// </summary>
		[JsonProperty("releaseText")]
		public string ReleaseText {
			get => releaseText;
			set => releaseText = value;
		}

		/// <summary>
		/// Текст в ЕФРСБ
		/// </summary>
		[JsonProperty("efrsbText")]
		public string EfrsbText {
			get => efrsbText;
			set => efrsbText = value;
		}

		/// <summary>
		/// Fields without an initializer stay null or default when their JSON keys are missing.
		/// </summary>
		ProcedureFinishStatus status;
		CourtAct courtAct;
		DateTime courtDate;
		string courtName;
		DateTime resolutionDate;
		Definition definition;
		ReleaseType releaseType;
		string efrsbText;
		/// <summary>
		/// These two start empty, so they are non-null unless the JSON sets them to null.
		/// </summary>
		string releaseText = string.Empty;
		string procedureCourtName = string.Empty;
	}
}
