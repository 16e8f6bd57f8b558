using System;

namespace OBVEVO.WebForms.Model
{
    /// <summary>
    /// Хранит данные принимаемые и передаваемые в\из браузер
    /// </summary>
    // ReSharper disable once InconsistentNaming
    public struct BwArgs
    {
        /// <summary>
        /// Идентификатов операции из контролера
        /// </summary>
        public Guid CallbackId;

        /// <summary>
        /// Принимаемые\передаваемые данные
        /// </summary>
        public String Data;

        /// <summary>
        /// Конструктор из двух параметров
        /// </summary>
        /// <param name="id">Идентификатов операции из контролера</param>
        /// <param name="d">Принимаемые\передаваемые данные</param>
        public BwArgs(Guid id, String d)
        {
            this.CallbackId = id;
            this.Data = d;
        }
    }
}
