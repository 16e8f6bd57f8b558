namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// A bank is a legal person that also carries custom fields.
	/// </summary>
	public interface IBank : ILegalPerson, GALRIRIX.Economic.Import.ICustomFields
	{
		IBankInfo BankInfo
		{ get; }
	}

	public interface ILegalPersonName
	{
		/// <summary>
		/// Полное наименование
		/// </summary>
		string Name
		{ get; set; }

		/// <summary>
		/// Краткое наименование
		/// </summary>
		string ShortName
		{ get; set; }

		/// <summary>
		/// Наименование в дательном падеже
		/// </summary>
		string NameTo
		{ get; set; }
	}

	// блокированность
	public interface IBlocked
	{
		/// <summary>
		/// The name of the lock holder.
		/// </summary>
		string Blocker
		{ get; set; }
	}

	// рождённость
	public interface IBorn
	{
		string BirthPlace
		{ get; set; }

		/// <summary>
		/// Null when the birth date is unknown.
		/// </summary>
		System.DateTime? BirthDate
		{ get; set; }
	}

	/// <summary>
	/// Информация о руководителе
	/// </summary>
	public interface IChiefInfo :
		INaturalPersonName
	{
		/// <summary>
		/// Должность
		/// </summary>
		string Position
		{ get; set; }

		/// <summary>
		/// Основание возможности подписи
		/// </summary>
		string DocumentBase
		{ get; set; }
	}

	public interface IClassifierFiller
	{
		/// <summary>
		/// Receives classifier entries as code and name pairs.
		/// </summary>
		void Add(string code, string name);
	}

	/// <summary>
	/// Представляет такую сущность, как контактная информация.
	/// Это может быть телефон, эл. адрес, факс и т.д.
	/// </summary>
	public interface IContactInfo
	{
		/// <summary>
		/// сам конксты контакта
		/// </summary>
		string text
		{ get; set; }

		/// <summary>
		/// Примечание
		/// </summary>
		string Note
		{ get; set; }

		/// <summary>
		/// Тип контакта
		/// </summary>
		IContactType ContactType
		{ get; set; }

		/// <summary>
		/// Публичность контактной информации. Может быть недоступна внешнему
		/// пользователю, но присутствовать в системе.
		/// </summary>
		bool IsPublic
		{ get; set; }

		/// <summary>
		///  Удаляет эту инфу
		/// </summary>
		void Delete();
	}

	/// <summary>
	/// Представляет справочник типов контактов
	/// </summary>
	public interface IContactTypeHome :
		OBVEVO.Common.CS.BLL.IHome
	{
		/// <summary>
		/// Creates the contact type within the given transaction.
		/// </summary>
		IContactType AddContactType(OBVEVO.Common.CS.BLL.ITransaction t);
		System.Collections.IList ContactTypes
		{ get; }
	}

	/// <summary>
	/// Интерфейс описывает способность контрагента обладать контактной информацией,
	/// и предоставлять (при необходимости) доступ к ней.
	/// </summary>
	public interface IContacted
	{
		/// <summary>
		/// Контакты контрагента
		/// </summary>
		System.Collections.IList Contacts
		{ get; }

		/// <summary>
		/// Добавляет новую контактную информацию заданного типа и возвращает ее
		/// </summary>
		IContactInfo AddContactInfo(IContactType ct);
	}

	/// <summary>
	/// Компонент поиска контрагентов
	/// </summary>
	public interface IContragentSearcher
	{
		/// <summary>
		/// Поиск контрагентов
		/// </summary>
		/// <param name="searchBy">
		/// Входной фильтр для заполнения, вместе со статусом авторизации и шаблоном запроса
		/// </param>
		/// <param name="source">
		/// Источник для получения данных (доступные источники всегда можно получить из внешней логики)
		/// </param>
		/// <returns>Адаптированный список найденных контрагентов</returns>
		System.Collections.Generic.IEnumerable<ISubject> SearchSubjects(ISearchBy searchBy, SubjectSourceType source);

		/// <summary>
		/// Получение расширенной информации о контрагенте
		/// </summary>
		/// <param name="subject">Входной идентифицированый контрагент</param>
		ISubject GetFullInfoOfSubject(ISubjectIdentifier subject);
	}

	/// <summary>
	/// Пользовательский интерфейс дополнительных данных, содержащих данные об исключении
	/// организации из ЕГРЮЛ.
	/// </summary>
	public interface IEGRExclusionInfo
	{
		/// <summary>
		/// Дата исключения организации из ЕГРЮЛ.
		/// </summary>
		System.DateTime ExclusionDate
		{ get; set; }

		/// <summary>
		/// Номер решения о принятии решения об исключении организации из ЕГРЮЛ.
		/// </summary>
		string ExclusionNumber
		{ get; set; }
	}

	/// <summary>
	/// Пользовательский интерфейс дополнительных данных, содержащих данные о 
	/// свидетельстве, выданном организации при внесении ее в ЕГРЮЛ.
	/// </summary>
	public interface IEGRSertificateInfo
	{
		/// <summary>
		/// Дата выдачи свидетельства из ЕГРЮЛ.
		/// </summary>
		System.DateTime Date
		{ get; set; }

		/// <summary>
		/// Свидетельство выдано.
		/// </summary>
		string Registrator
		{ get; set; }

		/// <summary>
		/// Номер свидетельства из ЕГРЮЛ.
		/// </summary>
		string Number
		{ get; set; }

		/// <summary>
		/// Серия свидетельства из ЕГРЮЛ.
		/// </summary>
		string Series
		{ get; set; }
	}

	/// <summary>
	/// Данные о свидетельстве и об исключении организации из ЕГРЮЛ.
	/// </summary>
	public interface IEGRSertificated
	{
		/// <summary>
		/// Свидетельство из ЕГРЮЛ.
		/// </summary>
		IEGRSertificateInfo EGRSertificate
		{ get; }

		/// <summary>
		/// Исключение из ЕГРЮЛ.
		/// </summary>
		IEGRExclusionInfo EGRExclusion
		{ get; }
	}

	/// <summary>
	/// Представляет интерфейс для танзакций экземпляров класса Subjects.Home
	/// </summary>
	public interface IESHome :
		OBVEVO.Common.CS.BLL.IHome,
		GALRIRIX.Economic.Import.IHomeBase
	{
		/// <summary>
		/// The new subject belongs to the transaction t.
		/// </summary>
		INaturalPerson AddNaturalPerson(OBVEVO.Common.CS.BLL.ITransaction t);
		ILegalPerson AddLegalPerson(OBVEVO.Common.CS.BLL.ITransaction t);

		/// <summary>
		/// Controls whether initials are used when detecting duplicates.
		/// </summary>
		bool UseInitialForDuplicates
		{ get; set; }
	}

	public interface IEmployee :
		IPositioned
	{
		/// <summary>
		/// Название организации работы
		/// </summary>
		string Organization
		{ get; set; }
	}

	/// <summary>
	/// Представляет интерфейс для объекта, обладающего всеми типами адресов
	/// предоставляя одновременный доступ для просмотра и изменения как всех типов,
	/// так и выбранного в настоящий момент. Прдусмотрен он для работы графического
	/// интерфейса.
	/// </summary>
	public interface IFullDefAddressed :
		IFullAddressed
	{
		/// <summary>
		/// Выбранный на данный момент тип адреса
		/// </summary>
		AddressType DefaultAddressType
		{ get; set; }

		/// <summary>
		/// Выбранный на данный момент адрес объекта
		/// </summary>
		IAddress DefaultAddress
		{ get; }
	}

	/// <summary>
	/// Представляет интерфейс для контрагента, который обладает всеми типами адресов,
	/// и предоставляет возможность установки как адреса по умолчанию, так и адреса,
	/// который будет использоваться при оповещениях
	/// </summary>
	public interface IFullDefNotifyAddressed :
		IFullDefAddressed
	{
		/// <summary>
		/// Текущий адрес для оповещений
		/// </summary>
		AddressType AddressTypeForNotify
		{ get; set; }

		/// <summary>
		/// для полной адресности добавилась функция получения основного адреса
		/// для уведомлений контрагента
		/// </summary>
		IAddress AddressForNotify
		{ get; }
	}

	/// <summary>
	/// Представляет интерфейс для контрагента, который обладает настройками нумерации
	/// как входящей, так и исходящей документации
	/// </summary>
	public interface IFullNumberingSettings
	{
		/// <summary>
		/// Настройки входящей нумерации
		/// </summary>
		INumberingSettings IncomingNumberingSettings
		{ get; }

		/// <summary>
		/// Настройки исходящей нумерации
		/// </summary>
		INumberingSettings OutcomingNumberingSettings
		{ get; }
	}

	/// <summary>
	/// Представляет интерфейс для объекта, обладающего юридическим адресом.
	/// </summary>
	public interface ILegalAddressed
	{
		/// <summary>
		/// Юридический адрес
		/// </summary>
		IAddress LegalAddress
		{ get; }
	}

	/// <summary>
	/// Интрефейс для контрагентов, обладающих свойством "менеджерности"
	/// </summary>
	public interface IManaged
	{
		/// <summary>
		/// Текущий руководитель
		/// </summary>
		IChiefInfo Chief
		{ get; }
	}

	/// <summary>
	/// Type of addresses
	/// </summary>
	public enum AddressType { Post = 1, Legal = 2, Real = 3 };

	/// <summary>
	/// Интерфейс описывает банковские реквизиты 
	/// контрагента.
	/// </summary>
	public interface IBankAccount
	{
		/// <summary>
		/// контрагент, владелец данного банковского счета
		/// </summary>
		ISubject Subject
		{ get; }

		/// <summary>
		/// Банк, у которого открыт данный банковский счет
		/// </summary>
		IBank Bank
		{ get; set; }

		/// <summary>
		/// Примечание
		/// </summary>
		string Note
		{ get; set; }

		/// <summary>
		/// Расчетный счет
		/// </summary>
		string RS
		{ get; set; }

		/// <summary>
		/// Физическое удаление
		/// </summary>
		void Delete();
	}

	/// <summary>
	/// Интерфейс описывает способность контрагента обладать банковскими реквизитами, 
	/// и предоставлять (при необходимости) доступ к ним.
	/// </summary>
	public interface IBankAccounted
	{
		/// <summary>
		/// Добавить расчетный счет в банке b
		/// </summary>
		IBankAccount AddBankAccount(IBank b);

		/// <summary>
		/// Основной счет для данного контрагента
		/// </summary>
		IBankAccount MainBankAccount
		{ get; set; }

		/// <summary>
		/// Все расчетные счета данного контрагента
		/// </summary>
		System.Collections.IList BankAccounts
		{ get; }
	}

	/// <summary>
	/// Type for home for keeping Bank
	/// </summary>
	public interface IBankHome :
		OBVEVO.Common.CS.BLL.IHome
	{
		/// <summary>
		/// Creates the bank within the given transaction.
		/// </summary>
		IBank AddBank(OBVEVO.Common.CS.BLL.ITransaction t);
		System.Collections.IList Banks { get; }
		/// <summary>
		/// Returns one portion of size PortionSize starting at Position. Count is passed by
		/// reference.
		/// </summary>
		System.Collections.IList SearchBanks(string txt, int PortionSize, int Position, ref int Count);
	}

	/// <summary>
	/// Интерфейс описывает реквизиты банка 
	/// для перечисления средств и списания платежей.
	/// </summary>
	public interface IBankInfo
	{
		/// <summary>
		/// Биковский идентификационный код
		/// </summary>
		string BIK
		{ get; set; }

		/// <summary>
		/// Код подразделения 
		/// расчетно-кассового центра
		/// </summary>
		string RKC
		{ get; set; }

		/// <summary>
		/// Кор.сч.
		/// </summary>
		string KS
		{ get; set; }
	}
}
