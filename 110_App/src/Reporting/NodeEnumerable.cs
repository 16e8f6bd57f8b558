namespace Reporting {
	using System.Collections.Generic;
	using System.Xml.Serialization;
	using App.Controls2;


	/// <summary>
	/// Класс для обеспечения foreach в отношении объектов списка, представленных 
	/// RouteBinding.
	/// </summary>
	public class NodeEnumerable : System.Collections.IEnumerable
	{

		/// <summary>
		/// Инициализующий конструктор.
		/// </summary>
		/// <param name="first">Первый член списка</param>
		public NodeEnumerable (RouteBinding first)
		{
			this.first = first;
		}


		/// <summary>
		/// Возвращает перечислитель, предназначенный для последовательного перебора 
		/// элементов списка. Обязательный член интерфейса.
		/// </summary>
		/// <returns>Объект - перечислитель</returns>
		public System.Collections.IEnumerator GetEnumerator ()
		{
			// Each call returns a fresh enumerator, so nested or repeated foreach loops do not
			// share a position.
			return new NodeEnumerator (this.first);
		}

		/// <summary>
		/// Первый член списка
		/// </summary>
		private RouteBinding first;

	}


	/// <summary>
	/// Класс для обеспечения foreach в отношении объектов списка, представленных 
	/// RouteBinding.
	/// </summary>
	public class NodeEnumerator : System.Collections.IEnumerator
	{

		/// <summary>
		/// Первый член списка
		/// </summary>
		private RouteBinding first;


		/// <summary>
		/// Инициализующий конструктор.
		/// </summary>
		/// <param name="first">Первый член списка.</param>
		public NodeEnumerator (RouteBinding first)
		{
			this.first = first;
			// A null current means the enumerator is before the first element.
			this.current = null;
		}


		/// <summary>
		/// Возвращает текущий элемент в члене списка. 
		/// Обязательный член интерфейса.
		/// </summary>
		/// <value>Текущий член списка.</value>
		public object Current
		{
			// Null before the first MoveNext and after the last one.
			get {return current;}
		}

		/// <summary>
		/// Очищает перечислитель, установив его в исходную позицию, 
		/// которая находится перед первым элементом.
		/// </summary>
		public void Reset ()
		{
			this.current = null;
		}


		/// <summary>
		/// Перемещает перечислитель к следующему элементу списка.
		/// Обязательный член интерфейса.
		/// </summary>
		/// <returns>true если перечислитель успешно перемещен к следующему элементу,
		/// или false, если данный перечислитель достиг конца списка</returns>
		public bool MoveNext ()
		{
			// From the start position this moves to first, so a null first gives an empty list.
			// Next is cast to RouteBinding, so a chain that holds a plain ListNode throws
			// InvalidCastException. Once the end is reached, current is null again, and a further
			// MoveNext starts over from first.
			this.current = (this.current == null) ? this.first : (RouteBinding) this.current.Next;
			return this.current != null;
		}


		/// <summary>
		/// Текущий элемент списка
		/// </summary>
		private RouteBinding current;

	}

}
