using System;

namespace OBVEVO.WebForms.Model
{
    /// <summary>
    /// Хранит данные, принимаемые и передаваемые в/из браузер
    /// </summary>
    // ReSharper disable once InconsistentNaming
    public struct BwFormArgs
    {
        /// <summary>
        /// Идентификатов операции из контролера
        /// </summary>
        public Guid CallbackId;

        /// <summary>
        /// Тип формы
        /// </summary>
        public String FormName;

        /// <summary>
        /// Тип операции
        /// </summary>
        public String FormOperation;

        /// <summary>
        /// Принимаемые/передаваемые данные
        /// </summary>
        public String Data;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="id">Идентификатов операции из контролера</param>
        /// <param name="formName">Тип формы</param>
        /// <param name="formOperation">Тип операции</param>
        /// <param name="data">Принимаемые/передаваемые данные</param>
        public BwFormArgs(Guid id, String formName, String formOperation, String data)
        {
            this.CallbackId = id;
            this.FormName = formName;
            this.FormOperation = formOperation;
            this.Data = data;
        }
    }
}
