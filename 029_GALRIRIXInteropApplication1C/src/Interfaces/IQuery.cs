using System;
namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Интерфейс запроса к базе данных.
	/// </summary>
	public interface IQuery
	{
		/// <summary>
		/// Устанавливает значение параметра запроса 
		/// </summary>
		/// <remarks>Параметр запроса в тексте должен начинаться с символа "&amp;", например:</remarks>
		/// <example>
		/// GALRIRIX.Interop.Application1C.Interfaces.IQuery query = app.CreateQuery();
		/// query.Text = "with Диапазон (начало, конец) as (select @Начало, @Конец)";
		/// query.SetParameter("Начало", 	beginDate);
		/// query.SetParameter("Конец", 	endDate);
		/// </example>
		/// <param name="name">Имя параметра запроса, если параметр запроса не встречается в запросе - вызывает исключение ApplicationException</param>
		/// <param name="parameter">Значение параметра</param>
		void SetParameter(string name, object parameter);
		
		/// <summary>
		/// Текст запроса
		/// </summary>
		string Text {get; set;}

		/// <summary>
		/// Выполнение запроса и получение результата.
		/// </summary>
		/// <returns>Результат последней выборки запроса</returns>
		object Execute();
	}
}
