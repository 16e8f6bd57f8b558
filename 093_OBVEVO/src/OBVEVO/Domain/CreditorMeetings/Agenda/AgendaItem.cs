using OBVEVO.Domain.CreditorMeetings.Claim;
using System.Collections;
using System.Collections.Generic;

namespace OBVEVO.Domain.CreditorMeetings.Agenda
{
    /// <summary>
    /// Пункт повестки собрания
    /// </summary>
    public class AgendaItem
    {
        /// <summary>
        /// Название вопроса
        /// </summary>
        public string названиеВопроса;
        /// <summary>
        /// СтатусВопроса
        /// </summary>
        public string статусВопроса;
        /// <summary>
        /// ВидВопроса
        /// </summary>
        public string видВопроса;
        /// <summary>
        /// Тип расчета голосов
        /// </summary>
        public string типРасчетаГолосов;
        /// <summary>
        /// Учитывать ли залоговые голоса кредиторов
        /// </summary>
        public bool учетГолосовЗалогКредиторов;
        /// <summary>
        /// Вопрос без голосования
        /// </summary>
        public bool вопросБезГолосования;
        /// <summary>
        /// Stored as a string beside the bool above.
        /// </summary>
        public string вопросБезГолосованияУстановлен;
        /// <summary>
        /// Тип бюллетеню
        /// </summary>
        public BulletinTypes типБюллетеня;
        /// <summary>
        /// Формулировка решения
        /// </summary>
        public string формулировкаРешения;
        /// <summary>
        /// An untyped list, so its items keep whatever form the serializer produces.
        /// </summary>
        public IList формулировкаОтвета;
        /// <summary>
        /// Вопрос включен в повестку
        /// </summary>
        public bool включенВповестку;
        /// <summary>
        /// Результат голосования по вопросу
        /// </summary>
        public DefaultVote ГолосованиеПоВопросу;
        /// <summary>
        /// Голоса пользователей
        /// </summary>
        public IList<UserVote> ГолосаПользователей;
        /// <summary>
        /// Варианты голосования
        /// </summary>
        public IList<VoteResult> ВариантыГолосования;
        /// <summary>
        /// Принятое решение
        /// </summary>
        public string принятоеРешение = null;
        /// <summary>
        /// id заявки требований кредиторов на допуск ко второй загрузке документов 
        /// </summary>
        public string привязкаЗаявкиКдопВопросу = null;
        /// <summary>
        /// Номер в списке вопросов собрания
        /// </summary>
        public string номерВсписке;
    }
}
