namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Обновление объекта
	/// </summary>
	public interface IUpdate
	{
		/// <summary>
		/// Обновить данные объекта
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		object Update(object	obj);
	}
}
