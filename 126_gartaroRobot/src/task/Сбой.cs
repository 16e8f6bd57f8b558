/*
 * Placeholder task made when fetching a procedure's task list fails, with the failure text as its
 * description.
 */
namespace GARTARO.Robot.task
{
    class Сбой: AЗадача_для_процедуры,IДля_ошибки
    {
        public string ex { get; set ; }

        public override string Формулировка { get { return "Технический сбой при получении списка задач по процедуре"; } }

        public override string КраткаяФормулировка => "ручное управление";

        /// <summary>
        /// Returns the stored ex text, which is null until it is set.
        /// </summary>
        public override string ОписаниеЗадачи { get { return ex; } }
    }
}
