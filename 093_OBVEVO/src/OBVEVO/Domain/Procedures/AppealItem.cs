namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// типовая строка таблицы Жалоб
    /// </summary>
    public class AppealItem
    {
        /// <summary>
        /// сведения о заявителе
        /// </summary>
        public string СведенияОЗаявителе { get; set; }

        /// <summary>
        /// содержание жалобы
        /// </summary>
        public string СодержаниеЖалобы { get; set; }

        /// <summary>
        /// статья
        /// </summary>
        public string Статья { get; set; }

        /// <summary>
        ///  сведения о рассмотрении
        /// </summary>
        public string СведенияОРассмотрении { get; set; }

        /// <summary>
        /// дата рассмотрения
        /// </summary>
        public string ДатаРассмотрения { get; set; }

        /// <summary>
        /// номер документа по итогам рассмотрения
        /// </summary>
        public string НомерДокументаПоИтогам { get; set; }

        /// <summary>
        /// принятое решение
        /// </summary>
        public string ПриятоеРешение { get; set; }

        /// <summary>
        /// сведения о пересмотре
        /// </summary>
        public string СведенияОПересмотре { get; set; }

        /// <summary>
        /// дата поступления жалобы
        /// </summary>
        public string ДатаПоступленияЖалобы { get; set; }

    }
}
