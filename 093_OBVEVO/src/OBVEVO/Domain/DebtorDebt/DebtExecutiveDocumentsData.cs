using System;

namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Должник - Суд - Исполнительные документы
    /// </summary>
    public class DebtExecutiveDocumentsData
    {
        /// <summary>
        /// есть исполнительный лист
        /// </summary>
        public Boolean IsExecutiveListReceived
        {
            // Each flag is independent of its matching date and number fields; a true flag does
            // not guarantee those strings are filled.
            get;
            set;
        }

        /// <summary>
        /// серия - исполнительный лист
        /// </summary>
        public String DocSeries
        {
            get;
            set;
        }

        /// <summary>
        /// номер - исполнительный лист
        /// </summary>
        public String DocNumber
        {
            get;
            set;
        }

        /// <summary>
        /// дата выдачи ИЛ
        /// </summary>
        public String DocDate
        {
            get;
            set;
        }

        /// <summary>
        /// сумма в ИЛ
        /// </summary>
        public String ExecutiveListSum
        {
            // The sum is a string, so arithmetic needs parsing, and a null or empty value must be
            // handled by the caller.
            get;
            set;
        }

        /// <summary>
        /// возбуждено исполинетльное производство
        /// </summary>
        public Boolean IsEnforcementProceedingsInitiated
        {
            get;
            set;
        }

        /// <summary>
        /// Дата возбуждения исполинетльного производства
        /// </summary>
        public String DateOfInitiationOfEnforcementProceedings
        {
            // This date and the number below belong with the initiated flag, but nothing here
            // checks that they agree.
            get;
            set;
        }

        /// <summary>
        /// Номер исполинетльного производства
        /// </summary>
        public String NumberOfEnforcementProceedings
        {
            get;
            set;
        }

        /// <summary>
        /// Имя пристава
        /// </summary>
        public String NameOfTheBailiff
        {
            get;
            set;
        }

        /// <summary>
        /// Исполнительное производство завершено
        /// </summary>
        public Boolean IsEnforcementProceedingsCompleted
        {
            get;
            set;
        }

        /// <summary>
        /// Дата завершения исполнительного производства
        /// </summary>
        public String DateOfCompletionOfTheEnforcementProceedings
        {
            // Completion date and end reason may hold values while the completed flag is false;
            // this class does not reconcile them.
            get;
            set;
        }

        /// <summary>
        /// Причина завершения
        /// </summary>
        public String EndReason
        {
            get;
            set;
        }

        /// <summary>
        /// Комментарии
        /// </summary>
        public String Notes
        {
            get;
            set;
        }
    }
}
