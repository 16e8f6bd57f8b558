using OBVEVO.Domain.CreditorMeetings.Initiator;
using Newtonsoft.Json;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Serialization;

namespace OBVEVO.Domain.CreditorMeetings.Agenda
{
	/// <summary>
	/// Вопрос повестки
	/// </summary>
	public class AgendaItem
	{
		/// <summary>
		/// These public fields have no JsonProperty, so they serialize under their Russian field
		/// names exactly as spelled here.
		/// </summary>
		public string названиеВопроса;
		public string статусВопроса;
		public string видВопроса;
		public string типРасчетаГолосов;
		public bool учетГолосовЗалогКредиторов;
		public bool вопросБезГолосования;
		public string вопросБезГолосованияУстановлен;
		public BulletinTypes типБюллетеня;
		public string формулировкаРешения;
		/// <summary>
		/// This is an untyped IList. Its elements deserialize as JSON tokens rather than strings,
		/// unlike ShortQuestion.Answer.
		/// </summary>
		public IList формулировкаОтвета;

		public bool включенВповестку;
		public DefaultVote ГолосованиеПоВопросу;
		public IList<UserVote> ГолосаПользователей;
		public IList<VoteResult> ВариантыГолосования;
		public string принятоеРешение;
		public string привязкаЗаявкиКдопВопросу;
		public string номерВсписке;
	}

	/// <summary>
	/// Бюллетени
	/// </summary>
	public class Bulletin
	{
		/// <summary>
		/// The lowercase name makes this serialize as "type".
		/// </summary>
		public BulletinTypes type { get; set; }
		public Guid DocumentId { get; set; }
		public string Name { get; set; }

		/// <summary>
		/// This is the only constructor. Newtonsoft.Json uses it when deserializing and matches the
		/// parameters to the JSON keys by name.
		/// </summary>
		public Bulletin(BulletinTypes type, Guid documentId, string name)
		{
			this.type = type;
			this.DocumentId = documentId;
			this.Name = name;
		}
	}
	public static class BulletinTypesHelper
	{
		/// <summary>
		/// BulletinBuilder maps to the code "Bulletin7", not to its own name. Any enum value not
		/// listed here throws.
		/// </summary>
		public static string BulletinCode(this BulletinTypes type)
		{
			switch (type)
			{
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
					return "Bulletin7";
				case BulletinTypes.Bulletin8:
					return "Bulletin8";
				case BulletinTypes.Bulletin9:
					return "Bulletin9";
				default:
					throw new NotImplementedException("Код для типа бюллетеней " + type.ToString() + " не реализован!");
			}
		}
		public static string BulletineName(this BulletinTypes type)
		{
			switch (type)
			{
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
					// BulletinBuilder shares its display name with Bulletin1, so the name alone
					// cannot tell the two apart.
					return "Бюллетень №1 (простой)";
				case BulletinTypes.Bulletin8:
					return "Бюллетень по дополнительным вопросам";
				case BulletinTypes.Bulletin9:
					return "Бюллетень по включению дополнительного вопроса";
				default:
					throw new NotImplementedException("Наименование(описание) для типа " + type.ToString() + " не реализовано!");
			}
		}
	}
	/// <summary>
	/// When this dictionary is empty it is written as [] through EmptyObjToDefaultObjectConverter,
	/// and it must read back from [] or {}.
	/// </summary>
	public class CandidateDictionary : Dictionary<Guid, CreditorCandidate[]>
		, Converters.IDefaultSerializable, IComparable
	{
		/// <summary>
		/// Empty dictionaries are written as an empty JSON array, not as {}.
		/// </summary>
		public object DefaultWriteObject => new object[0];

		/// <summary>
		/// The result is 0 (equal) for the same instance, or when both dictionaries have the same
		/// count and the same keys in the same enumeration order. Values are not compared. Anything
		/// that is not such a dictionary returns -1. Example: two empty dictionaries give 0.
		/// </summary>
		public int CompareTo(object obj)
		{
			var other = obj as Dictionary<Guid, CreditorCandidate[]>;
			if (this.Equals(other))
			{
				return 0;
			}
			if (other is null) { return -1; }
			if (this.Count != other.Count) { return -1; }
			// Zip pairs entries by enumeration order, so the same keys inserted in a different
			// order can compare unequal.
			if (!this.Zip(other, (t, d) => t.Key == d.Key).All(t => t))
			{
				return -1;
			}
			return 0;
		}
	}
	/// <summary>
	/// Кандидат в шапке голосования
	/// </summary>
	public class CandidateHead
	{
		/// <summary>
		/// Кредитор
		/// </summary>
		[JsonProperty("кредитор")]
		public string CreditorName { get; set; }
		/// <summary>
		/// Кандидат
		/// </summary>
		[JsonProperty("кандидат")]
		public string CandidateName { get; set; }
		/// <summary>
		/// Количество голосов
		/// </summary>
		[JsonProperty("количествоГолосов")]
		public double VoteCount { get; set; }
	}
	/// <summary>
	/// Голос кредитора за кандидата
	/// </summary>
	public class CreditorCandidate
	{
		/// <summary>
		/// Признак того, что бюллетень недействителен
		/// </summary>
		[JsonProperty("бюллетеньНеДействителен")]
		public bool IsBulletinNotValid { get; set; }
		/// <summary>
		/// Кредитор
		/// </summary>
		[JsonProperty("кредитор")]
		public ShortCreditorInfo Creditor { get; set; }
		/// <summary>
		/// Кандидат
		/// </summary>
		[JsonProperty("кандидат")]
		public string CandidateName { get; set; }
		/// <summary>
		/// Голос от кредитора
		/// </summary>
		[JsonProperty("количествоГолосов")]
		public string VoteCount { get; set; }
	}

	/// <summary>
	/// Повестка собраний процедуры
	/// </summary>
	public class MeetingAgenda
	{
		/// <summary>
		/// Дата проведения собрания
		/// </summary>
		[JsonProperty("датаСобрания")]
		public DateTime MeetingDate { get; set; }

		/// <summary>
		/// Основные вопросы повестки
		/// </summary>
		[JsonProperty("основныеВопросы")]
		public ShortQuestion[] Questions { get; set; }
	}

	/// <summary>
	/// Повестка процедуры
	/// </summary>
	public class ProcedureAgenda
	{
		/// <summary>
		/// Название процедуры
		/// </summary>
		[JsonProperty("названиеПроцедуры")]
		public string ProcedureName { get; set; }

		/// <summary>
		/// Призннак текущей процедуры
		/// </summary>
		[JsonProperty("текущая")]
		public bool IsCurrent { get; set; }

		/// <summary>
		/// Признак закрытой процедуры 
		/// </summary>
		[JsonProperty("закрыт")]
		public bool IsClosed { get; set; }

		/// <summary>
		/// Собрания процедуры
		/// </summary>
		[JsonProperty("собрания")]
		public MeetingAgenda[] MeetingAgenda { get; set; }
	}

	/// <summary>
	/// Вопрос 
	/// </summary>
	public class Question : ShortQuestion
	{
		/// <summary>
		/// Короткое название
		/// </summary>
		[JsonProperty("короткоеНазвание")]
		public string ShortTitle { get; set; }

		/// <summary>
		/// Статус вопроса
		/// </summary>
		[JsonProperty("статусВопроса")]
		public string Status { get; set; }

		/// <summary>
		/// Голосование по вопросу
		/// </summary>
		[JsonConverter(typeof(Converters.EmptyObjToDefaultObjectConverter<DefaultVote>))]
		[JsonProperty("голосованиеПоВопросу")]
		public DefaultVote Vote { get; set; } = new DefaultVote();

		/// <summary>
		/// Принятое решение
		/// </summary>
		[JsonProperty("принятоеРешение")]
		public string AcceptedDecision { get; set; }

		/// <summary>
		/// Привязка заявки к доп. вопросу
		/// </summary>
		[JsonProperty("привязкаЗаявкиКдопВопросу")]
		public Guid? LinkSuggestionToAdditional { get; set; }

		/// <summary>
		/// Номер в списке
		/// </summary>
		[JsonProperty("номерВсписке")]
		public string ListNumber { get; set; }

		/// <summary>
		/// ИД вопроса
		/// </summary>
		[JsonProperty("ид")]
		public Guid Id { get; set; }
	}

	/// <summary>
	/// Краткая информация о кредиторе
	/// </summary>
	public class ShortCreditorInfo
	{
		/// <summary>
		/// ИД кредитора, если есть
		/// </summary>
		[JsonProperty("id")]
		public Guid? Id { get; set; }
		/// <summary>
		/// Название
		/// </summary>
		[JsonProperty("наименование")]
		public string Name { get; set; }
	}

	/// <summary>
	/// Краткая информация о вопросе
	/// </summary>
	public class ShortQuestion
	{
		/// <summary>
		/// Название вопроса 
		/// </summary>
		[JsonProperty("названиеВопроса")]
		public string Title { get; set; } = string.Empty;

		/// <summary>
		/// Тип бюллетеня для голосования
		/// </summary>
		[JsonProperty("типБюллетеня")]
		public string BulletinType { get; set; }

		/// <summary>
		/// Тип расчета голосов
		/// </summary>
		[JsonProperty("типРасчетаГолосов")]
		public string VoteCalculationType { get; set; }

		/// <summary>
		/// Учитывать голоса залоговых кредиторов?
		/// </summary>
		[JsonProperty("учетГолосовЗалогКредиторов")]
		public bool IsVoteCountingMortgageCreditor { get; set; }

		/// <summary>
		/// Вопрос без голосов
		/// </summary>
		[JsonProperty("вопросБезГолосования")]
		public bool IsWithoutVote { get; set; }

		/// <summary>
		/// В каком виде Вопрос без голосов установлен
		/// </summary>
		[JsonProperty("вопросБезГолосованияУстановлен")]
		public string WithoutVoteSelected { get; set; }

		/// <summary>
		/// Формулировка решения
		/// </summary>
		[JsonProperty("формулировкаРешения")]
		public string Decision { get; set; }

		/// <summary>
		/// Формулировка ответа
		/// </summary>
		[JsonProperty("формулировкаОтвета")]
		public string[] Answer { get; set; }

		/// <summary>
		/// Включен в повестку
		/// </summary>
		[JsonProperty("включенВповестку")]
		public bool IsInAgenda { get; set; }

		/// <summary>
		/// Вид вопроса(основной/доп./заявка)
		/// </summary>
		[JsonProperty("типСоздания")]
		public object CreateType { get; set; }
	}
	/// <summary>
	/// Голосавание по умолчанию
	/// </summary>
	public class DefaultVote
		: Converters.IDefaultSerializable, IComparable
	{
		/// <summary>
		/// Недействительные бюллетени
		/// </summary>
		[JsonProperty("недействительныеБюллетени", DefaultValueHandling = DefaultValueHandling.Ignore
			, NullValueHandling = NullValueHandling.Ignore)]
		public Dictionary<Guid, bool> NotValidBulletines { get; set; }
		/// <summary>
		/// Допустимое количество кандидатов
		/// </summary>
		[JsonProperty("допустимоеКоличествоКандидатов", DefaultValueHandling = DefaultValueHandling.Ignore
			, NullValueHandling = NullValueHandling.Ignore)]
		public int MaxCandidatesCount { get; set; }
		/// <summary>
		/// Кандидаты шапка
		/// </summary>
		[JsonProperty("кандидатыШапка", DefaultValueHandling = DefaultValueHandling.Ignore
			, NullValueHandling = NullValueHandling.Ignore)]
		public CandidateHead[] CandidateHeads { get; set; }
		/// <summary>
		/// Кандидаты
		/// </summary>
		[JsonProperty("кандидаты", DefaultValueHandling = DefaultValueHandling.Ignore
			, NullValueHandling = NullValueHandling.Ignore)]
		[JsonConverter(typeof(Converters.EmptyObjToDefaultObjectConverter<CandidateDictionary>))]
		public IDictionary<Guid, CreditorCandidate[]> Candidates { get; set; }
		/// <summary>
		/// Голоса пользователей
		/// </summary>
		[JsonProperty("голосаПользователей", DefaultValueHandling = DefaultValueHandling.Ignore
			, NullValueHandling = NullValueHandling.Ignore)]
		public UserVote[] UserVotes { get; set; }
		/// <summary>
		/// Варианты голосования
		/// </summary>
		[JsonProperty("вариантыГолосования", DefaultValueHandling = DefaultValueHandling.Ignore
			, NullValueHandling = NullValueHandling.Ignore)]
		public VoteVariant[] VoteVariants { get; set; }

		/// <summary>
		/// JsonIgnore keeps this helper out of the serialized vote.
		/// </summary>
		[JsonIgnore]
		public object DefaultWriteObject
							=> new object[0];

		/// <summary>
		/// Collections are compared by reference. A new DefaultVote (all collections null,
		/// MaxCandidatesCount 0) therefore equals another new one and is written as []. Any vote
		/// with a non-null collection differs from the default, even if that collection is empty.
		/// </summary>
		public int CompareTo(object obj)
		{
			if (this.Equals(obj))
			{
				return 0;
			}
			if (!(obj is DefaultVote other))
			{
				return -1;
			}
			if (this.NotValidBulletines != other.NotValidBulletines
				|| this.MaxCandidatesCount != other.MaxCandidatesCount
				|| this.CandidateHeads != other.CandidateHeads
				|| this.Candidates != other.Candidates
				|| this.UserVotes != other.UserVotes
				|| this.VoteVariants != other.VoteVariants)
			{
				return -1;
			}
			return 0;
		}
	}
	/// <summary>
	/// Вопросы по видам
	/// </summary>

	public class SortedQuestions
	{
		/// <summary>
		/// Основные вопросы
		/// </summary>
		[JsonProperty("основныеВопросы")]
		public Question[] MainQuestions { get; set; }
		/// <summary>
		/// Дополнительные вопросы
		/// </summary>
		[JsonProperty("дополнительныеВопросы")]
		public Question[] AdditionalQuestions { get; set; }
		/// <summary>
		/// Заявки 
		/// </summary>
		[JsonProperty("заявки")]
		public Question[] Suggestions { get; set; }
	}
	/// <summary>
	/// Голос пользователя по вопросу
	/// </summary>
	public class UserVote
	{
		/// <summary>
		/// ИД вопроса
		/// </summary>
		[JsonProperty("id")]
		public Guid Id { get; set; }
		/// <summary>
		/// Вариант
		/// </summary>
		[JsonProperty("голосПоВопросу")]
		public string VoteQuestion { get; set; }
		/// <summary>
		/// Признак того, что бюллетень недействителен
		/// </summary>
		[JsonProperty("бюллетеньНеДействителен")]
		public bool? IsBulletinNotValid { get; set; }
	}
	/// <summary>
	/// Результат голосования по варианту
	/// </summary>
	public class VoteResult
	{
		/// <summary>
		/// These properties have no JsonProperty, so the keys are the capitalised Russian property
		/// names, unlike VoteVariant.
		/// </summary>
		public string НазваниеВарианта { get; set; }
		public string ЗначениеОтвета { get; set; }
		public string КоличествоГолосов { get; set; }
		public string ТребованияСумма { get; set; }
	}
	/// <summary>
	/// Вариант голосования
	/// </summary>
	public class VoteVariant
	{
		/// <summary>
		/// Название варианта
		/// </summary>
		[JsonProperty("названиеВарианта")]
		public string VariantName { get; set; }
		/// <summary>
		/// Значение ответа
		/// </summary>
		[JsonProperty("значениеОтвета")]
		public string AnswerValue { get; set; }
		/// <summary>
		 /// Количество голосов
		 /// </summary>
		[JsonProperty("количествоГолосов")]
		public string VoteCount { get; set; }
		/// <summary>
		/// Сумма
		/// </summary>
		[JsonProperty("требованияСумма")]
		public string ClaimSum { get; set; }
	}
}
