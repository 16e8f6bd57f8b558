namespace GALRIRIX.Merger
{
	/// <summary>
	/// Перечисление типов файлов
	/// </summary>
	internal enum FileFormatType: int
	{
		/// <summary>
		/// The explicit values let the file type be stored or compared as a number.
		/// </summary>
		CSV = 1,
		XML = 2
	}
}
