using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.OS
{
        /// <summary>Группа OC
        /// <remarks>
        /// <para>Соответствует идентификатрам справочника
        /// Основные средства.Группа</para>
        /// </remarks>
        /// </summary>
        public enum EnumGroupOS
        {
            /// <summary>
            /// Numbering starts at 1, so default(EnumGroupOS), which is 0, is not a named group.
            /// </summary>
            Building = 1,         //Здания
            Construction = 2,     //Сооружения
            ControlMeans = 3,     //Средства контроля
            MachineryAndEquipment = 4,   //Машины и оборудование
            Cars = 5     //Транспортные средства  
        }

        /// <summary>
        /// Интерфейс объекта Кладовая машина для Основных средств.
        /// </summary>
        public interface IKmItemOS : IKmItem, ICloneable
        {
            //номер группы OC id для справчочника
            string IdentifierGroupOS { get; }
            //Группа OC
            int IdGroupOS { get; }
            //Стоимость на конец периода C - Р
            double EndCost { get;  }
            // Дата ввода в экспл BuhDateCreateAndTypeOrder
            DateTime DateCreate { get; }
            //Фактическое кол-во
            int ActualCount { get; }
            //Цена фактическое
            double ActualPrice { get; }

        }
}
