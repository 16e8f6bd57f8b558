using valvinia.mod.alravio.bind_ama;
using valvinia.mod.alravio.debtor;
using valvinia.mod.alravio.debtor.КМ.select2;
using valvinia.mod.alravio.debtor.КМ;
using valvinia.mod.alravio.efrsb;
using valvinia.mod.alravio.manager;
using valvinia.mod.alravio.procedure;
namespace valvinia.mod.alravio
{
	/// <summary>
	/// Module contract: the browser page and its ajax methods, plus the link to the host program
	/// used to fetch and publish data.
	/// </summary>
	public interface IModule : IСтраница_в_браузере_для_процедуры, IМетоды_ajax_страницы
	{
		/// <summary>
		/// Must be set before any page or ajax call needs host data. The link is IDisposable, so
		/// the owner that replaces it should dispose the old one.
		/// </summary>
		valvinia.mod.alravio.bind_ama.IМетоды связь_с_LORDATEC { get; set; }
	}

	namespace bind_ama
	{
		/// <summary>
		/// интерфейс обмена с LORDATEC посредством WCF сервиса "/ama/notary.wcf"
		/// </summary>
		public interface IМетоды : System.IDisposable
		{
			/// <summary>
			/// Returns the manager's details looked up by the manager's INN.
			/// </summary>
			manager.info получить_информацию_об_АУ(string ИНН_АУ);


			/// <summary>
			/// информация, размещаемая только СПАУ о должнике для каждого сообщения (объявления) публикуемого на ЕФРСБ
			/// </summary>
			/// <param name="ИНН_должника">подразумевается для каждого запроса</param>
			debtor.info получить_информацию_о_должнике(string ИНН_должника);


			/// <summary>
			/// информация о банковских счетах должника
			/// </summary>
			/// <param name="ИНН_должника">подразумевается для каждого запроса</param>
			valvinia.mod.alravio.debtor.Bank_account[] получить_информацию_о_банковских_счетах_должника(string ИНН_должника);


			/// <summary>
			/// номер (идентификатор) по классификатору (указанному и опорными типами субъекта)
			/// </summary>
			/// <param name="ИНН_должника">подразумевается для каждого запроса</param>
			Results найти_учётные_еденицы_КМ(string ИНН_должника, string поисковая_строка);


			/// <summary>
			/// информация об учётных единицах КМ в указнном формате
			/// </summary>
			/// <param name="ИНН_должника">подразумевается для каждого запроса</param>
			Учётная_единица[] получить_учётные_еденицы_КМ(string ИНН_должника, string[] ama_ids);

			/// <summary>
			/// выгрузка и публикация сообщения (объявления) в ЕФРСБ
			/// </summary>
			string Разместить_черновик_объявления_о_торгах_на_ЕФРСБ(На_публикацию_в_ЕФРСБ публикация);


			/// <summary>
			/// выгрузка и публикация объявления о результатах торгов в ЕФРСБ
			/// </summary>
			void Разместить_черновик_объявления_о_результатах_торгов_на_ЕФРСБ();


			/// <summary>
			/// Needs both INNs because one debtor may have several procedures with different
			/// managers.
			/// </summary>
			procedure.info получить_информацию_о_процедуре(string ИНН_должника, string ИНН_АУ);

			/// <summary>
			/// генерация документов через АМА
			/// </summary>
			void на_генерацию_документа(Deserializable_Процедура процедура, string filename, string file_body_html);

		}



		/// <summary>
		/// интерфейс обмена с LORDATEC фотографий посредством WCF сервиса "/ama/notary.wcf"
		/// </summary>
		public interface IМетоды_работы_с_фотографиями
		{

			/// <summary>
			/// Preview images are scaled to fit within max_width by max_height.
			/// </summary>
			lot.Фотография[] фотографии_для_превью(lot.Контекст лот, int max_width, int max_height);

			/// <summary>
			/// Copies photos of the accounting units grouped into this lot into the lot's own set.
			/// </summary>
			lot.Фотография[] прикрепить_фотографии_объектов_КМ(lot.Контекст лот);

			lot.Фотография[] добавить_фотографии(valvinia.mod.alravio.lot.Контекст лот);

			/// <summary>
			/// Returns the photos left after the deletion.
			/// </summary>
			lot.Фотография[] удалить_фотографии(valvinia.mod.alravio.lot.Контекст лот, string[] filenames);

			void открыть_папку_фотографий(lot.Контекст лот);

			void открыть_фотографию(lot.Контекст лот, string filename);

			lot.Фотография[] подготовить_фотографии_для_этп(lot.Контекст лот);

			lot.Фотография[] получить_фотографию_для_этп(valvinia.mod.alravio.lot.Контекст лот, string filename);

			/// <summary>
			/// The lot's photo storage is keyed by trading date, so a date change must be reported
			/// with both old_date and new_date or the photos are lost to the lot.
			/// </summary>
			lot.Фотография[] сообщить_LORDATEC_о_изменении_даты(valvinia.mod.alravio.lot.Контекст лот, string old_date, string new_date);
		}

	}



}
