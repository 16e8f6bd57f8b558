using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
	/// <summary>
	/// Голосование по умолчанию.
	/// </summary>
	public class DefaultVote: IDefaultSerializable, IComparable {
		/// <summary>
		/// Недействительные бюллетени.
		/// Атрибуты сериализации по умолчанию и для дефолтного значения null нужны для того, чтобы
		/// при записи объекта не писать свойства, когда они равны null
		/// </summary>
		[JsonProperty("недействительныеБюллетени", DefaultValueHandling = DefaultValueHandling.Ignore, NullValueHandling = NullValueHandling.Ignore)]
		public Dictionary<Guid, bool> NotValidBulletines { get; set;}

		/// <summary>
		/// Допустимое количество кандидатов.
		/// </summary>
		[JsonProperty("допустимоеКоличествоКандидатов", DefaultValueHandling = DefaultValueHandling.Ignore, NullValueHandling = NullValueHandling.Ignore)]
		public int MaxCandidatesCount { get; set;}

		/// <summary>
		/// Шапки кандидатов.
		/// </summary>
		[JsonProperty("кандидатыШапка", DefaultValueHandling = DefaultValueHandling.Ignore, NullValueHandling = NullValueHandling.Ignore)]
		public CandidateHead[] CandidateHeads { get; set;}

		/// <summary>
		/// Кандидаты.
		/// </summary>
		[JsonProperty("кандидаты", DefaultValueHandling = DefaultValueHandling.Ignore, NullValueHandling = NullValueHandling.Ignore)]
		[JsonConverter(typeof(EmptyObjToDefaultObjectConverter<CandidateDictionary>))]
		public IDictionary<Guid, CreditorCandidate[]> Candidates { get; set;}

		/// <summary>
		/// Голоса пользователей
		/// </summary>
		[JsonProperty("голосаПользователей", DefaultValueHandling = DefaultValueHandling.Ignore, NullValueHandling = NullValueHandling.Ignore)]
		public UserVote[] UserVotes { get; set;}

		/// <summary>
		/// Варианты голосования.
		/// </summary>
		[JsonProperty("вариантыГолосования", DefaultValueHandling = DefaultValueHandling.Ignore, NullValueHandling = NullValueHandling.Ignore)]
		public VoteVariant[] VoteVariants { get; set;}

		/// <summary>
		/// Конструкция (параметры).
		/// </summary>
		[JsonIgnore]
		public object DefaultWriteObject => new object[] {};

		/// <summary>
		/// Returns 0 for equal and -1 for any difference; it never returns 1, so it states
		/// equality, not an ordering.
		/// </summary>
		public int CompareTo(object? obj) {
			var other = obj as DefaultVote;

			// Equals is reference equality here, so the same instance, or two nulls, short-circuit
			// to 0.
			if(this.Equals(other))
				return 0;

			if(other == null)
				return -1;

			// These collections are compared by reference, so two votes holding equal but
			// separately built arrays or dictionaries still differ.
			if(this.NotValidBulletines != other.NotValidBulletines
				|| this.MaxCandidatesCount != other.MaxCandidatesCount
				|| this.CandidateHeads != other.CandidateHeads
				|| this.Candidates != other.Candidates
				|| this.UserVotes != other.UserVotes
				|| this.VoteVariants != other.VoteVariants)
				return -1;

			return 0;
		}
	}
}
