using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import
{
    /// <summary>
    /// Задача импорта
    /// </summary>
    public interface ITaskImport1C
	{
        /// <summary> Выполнить задачу импорта
        /// </summary>
        /// <returns>
        /// </returns>
        /// <param name="server">Описывает подключение к серверу 1С:Предприятие</param>
        /// <exception cref="System.ApplicationException">Ошибка при решении задачи импорта.</exception>
        void Import(IServer1C server);
        
        /// <summary>
        /// Прервать выполнение задачи импорта
        /// </summary>
        bool Interrupt { set; }
        /// <summary>
        /// Название задачи импорта
        /// </summary>
        string NameTask { get; }
	}
}
