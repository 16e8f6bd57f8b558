using GARTARO.Domain.DebtorDebt;
using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// Values are explicit and have gaps: 19, 20 and 23 are unused. Stored or sent numbers depend
    /// on them, so never renumber a member, and give a new one an unused value.
    /// </summary>
    public enum AppointmentType
    {
        /// <summary>
        /// Пользовательская.
        /// </summary>
        Custom = 0,

        /// <summary>
        /// Необходимо произвести мероприятие.
        /// </summary>
        Action = 1,

        /// <summary>
        /// Собрание кредиторов.
        /// </summary>
        Assembly = 2,

        /// <summary>
        /// Публикация новости.
        /// </summary>
        News = 3,

        /// <summary>
        /// Подготовить отчёт и внести деньги главному ФУ.
        /// </summary>
        Analytics = 4,

        /// <summary>
        /// Необходимо оповещение мероприятия.
        /// </summary>
        AssemblyNotification = 5,

        /// <summary>
        /// Необходимо сформировать протокол.
        /// </summary>
        AssemblyProtocol=6,

        /// <summary>
        /// Value 7 has no description here; keep the number fixed, since the value sequence depends
        /// on it.
        /// </summary>
        ReportFinManager = 7,

        /// <summary>
        /// заседание на Эфире
        /// </summary>
        AssemblyElrolor=8,
        /// <summary>
        /// Процедура реализации
        /// </summary>
        ProcedureImplementationFedresurse=9,
        /// <summary>
        /// Завершить конкурсное производство
        /// </summary>
        FinishProcedureFedresurse=10,
        /// <summary>
        /// Назначить Управляющего
        /// </summary>
        AssignedManagerFedresurse=11,
        /// <summary>
        /// Признать несостоявшимся ввиду допуска к участию в торгах менее двух проектов сделок
        /// </summary>
        InvalidDeal=12,
        /// <summary>
        /// Назначен управляющий в Коммерсант
        /// </summary>
        AssignedManagerCommersant=13,
        /// <summary>
        /// Результаты заседания по участникам
        /// </summary>
        AssemblyResultFedresurse=14,
        /// <summary>
        /// Необходимо сформировать отчет для КП для перечисления
        /// </summary>
        ReportKP=15,
        /// <summary>
        /// Необходимо сформировать расчет для налоговой                    
        /// </summary>
        StatementToTaxationKP=16,
        /// <summary>
        /// Событие Google календаря добавленное из КП                    
        /// </summary>
        AssemblyDocs = 17,
        /// <summary>
        /// Регистрация на ВСРО                    
        /// </summary>
        AssemblyReg =18,
        /// <summary>
        /// Судебное заседание из картотеки дел
        /// </summary>
        CalendarHearing = 19,
        /// <summary>
        /// Необходимо выполнить резервное копирование базы данных
        /// </summary>
        DatabaseBackupRemind = 21,
        /// <summary>
        /// Заканчивается оплаченный доступ к резервному копированию в облако
        /// </summary>
        SupportEndBackupRemind = 22,
        /// <summary>
        /// торги ЕФРСБ                    
        /// </summary>
        EfrsbTrade = 24,
        /// <summary>
        /// собрание кредиторов
        /// </summary>
        EfrsbCreditorMeeting =25,
        /// <summary>
        /// комитет кредиторов
        /// </summary>
        EfrsbCommitteeMeeting =26,
        /// <summary>
        /// собрание работников
        /// </summary>
        EfrsbWorkerMeeting=27,
        /// <summary>
        /// собрание участников строительства
        /// </summary>
        EfrsbParticipantsBuildingMeeting=28
    }
}
