using System;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    ///     Процедура.
    /// </summary>
    public class ManProcModel
    {
        /// <summary>
        ///     ИД Управляющего
        /// </summary>
        public Guid ManagerId { get; set; }

        /// <summary>
        ///     ИД Процедуры
        /// </summary>
        public Guid ProcedureId { get; set; }

        /// <summary>
        /// Debtor id; the spelling DeptorId matches DebtorModel.DeptorId, so renaming one side
        /// alone breaks any name-based mapping between them. It is distinct from ProcedureId,
        /// ManprocId and ManagerId.
        /// </summary>
        public Guid DeptorId { get; set; }

        /// <summary>
        ///     Тип процедуры
        /// </summary>
        public string ProcedureType { get; set; }

        /// <summary>
        ///     Дата объявления о введении процедуры
        /// </summary>
        public string DeclarationDate { get; set; }

        /// <summary>
        ///     ИД Судебного акта об определении
        /// </summary>
        public string VerdictDefId { get; set; }

        /// <summary>
        ///     Судебный акт об определении
        /// </summary>
        public string VerdictDefDate { get; set; }

        /// <summary>
        ///     ИД Судебного акта о введении
        /// </summary>
        public string VerdictId { get; set; }

        /// <summary>
        ///     Судебный акт о введении
        /// </summary>
        public string VerdictDate { get; set; }

        /// <summary>
        ///     Определение суда о принятии заявления
        /// </summary>
        public bool BeginFoundation { get; set; }

        /// <summary>
        ///     Определение суда о назначении ФУ
        /// </summary>
        public bool AppointFoundation { get; set; }

        /// <summary>
        /// Тип определения передачи полномочий
        /// </summary>
        public string AppointFoundationText { get; set; }

        /// <summary>
        ///     наблюдения / реализации / финансового оздоровления
        /// </summary>
        public string ProcedureStartDate { get; set; }

        /// <summary>
        ///     наблюдения / реализации / финансового оздоровления
        /// </summary>
        public string ProcedureFinishDate { get; set; }

        /// <summary>
        ///     Дата выдачи доверенности/приказа
        /// </summary>
        public string AssignedManagerDate { get; set; }

        /// <summary>
        ///     Планируемый срок до
        /// </summary>
        public string ProcedureContinue { get; set; }

        /// <summary>
        ///     Газета Коммерсантъ
        /// </summary>
        public Guid NewspaperContactId { get; set; }

        /// <summary>
        ///     Какой номер
        /// </summary>
        public string NewspaperNo { get; set; }

        /// <summary>
        ///     Плакат №
        /// </summary>
        public string PosterNo { get; set; }

        /// <summary>
        ///     Дата публикации
        /// </summary>
        public string PublicationDate { get; set; }

        /// <summary>
        ///     Дата собрания НК
        /// </summary>
        public string AssemblyDate { get; set; }

        /// <summary>
        ///     Дата собрания УК
        /// </summary>
        public string AssemblyBuilderDate { get; set; }

        /// <summary>
        ///     Следующее заседание
        /// </summary>
        public string NextSessionDate { get; set; }

        /// <summary>
        ///     Дата завершения процедуры
        /// </summary>
        public string RegistrycloseDate { get; set; }

        /// <summary>
        ///     Адрес УА++
        /// </summary>
        public Guid ContactId { get; set; }

        /// <summary>
        ///     Дата закрытия
        /// </summary>
        public int Closed { get; set; }

        /// <summary>
        ///     (Список дат 'Внесения реестровых записей')
        /// </summary>
        public string LastRegistryDates { get; set; }

        /// <summary>
        ///     Имя владельца (DebtorInfo-ФИО)
        /// </summary>
        public string OwnerContactId { get; set; }

        /// <summary>
        ///     ИД Процедуры
        /// </summary>
        public Guid ManprocId { get; set; }

        /// <summary>
        ///     Номер
        /// </summary>
        public string EnsurenceDopNumber { get; set; }

        /// <summary>
        ///     Наименование
        /// </summary>
        public string EnsurenceDopName { get; set; }

        /// <summary>
        ///     Размер процентов
        /// </summary>
        public double Managerfee { get; set; }

        /// <summary>
        ///     Дата начала выплаты
        /// </summary>
        public string ManagerfeeDate { get; set; }

        /// <summary>
        ///     ИД Судьи
        /// </summary>
        public string JudgeId { get; set; }

        /// <summary>
        ///     Фамилия И.О. Судьи
        /// </summary>
        public string JudgeName { get; set; }

        /// <summary>
        ///     Заявитель. ИД
        /// </summary>
        public Guid DeclarantId { get; set; }

        /// <summary>
        ///     Фамилия И.О. Заявителя
        /// </summary>
        public string DeclarantName { get; set; }

        /// <summary>
        ///     Описание
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        ///     Переписка. Входящие
        /// </summary>
        public string MaskMailIn { get; set; }

        /// <summary>
        ///     Переписка. Исходящие
        /// </summary>
        public string MaskMailOut { get; set; }

        /// <summary>
        ///     Идентификатор синхронизации FA
        /// </summary>
        public Guid SyncId { get; set; }

        /// <summary>
        ///     Дата ответа ЕФРСБ
        /// </summary>
        public string FedresursDate { get; set; }

        /// <summary>
        ///     Номер ответа ЕФРСБ
        /// </summary>
        public string FedresursNumber { get; set; }

        /// <summary>
        ///     Перечень документов, полученных в рез-те инвентаризации
        /// </summary>
        public string InventoryData { get; set; }

        /// <summary>
        ///     Данные об утверждении оценки
        /// </summary>
        public string EstimateData { get; set; }

        /// <summary>
        ///     Данные о судьбах апелляционных жалоб
        /// </summary>
        public string Appeals { get; set; }
    }
}
