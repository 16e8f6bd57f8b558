namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Тег-интерфейс для обьектов способных получать примечание на импорт.
	/// </summary>
	public interface INoteable
	{
		/// <summary>
		/// Import notes are stored here.
		/// </summary>
		string Note {get; set;}
	}
}
