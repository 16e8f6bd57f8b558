namespace GALRIRIX.Interop.Application1C.Import.Km.WorkInProcess
{
	/// <summary>
	/// Описание объекта незавершенного строительства
	/// </summary>
	internal class KmItemWorkInProc : KmItem
	{
		/// <summary>
		/// Конструкотор
		/// </summary>
		public KmItemWorkInProc():base()
		{
		}
		/// <summary>
		/// тип - незавершенное производство
		/// </summary>
		public override typeKM	TypeKM { get { return typeKM.WorkInProcess; } }
		/// <summary>
		/// свойство - количество 
		/// </summary>
		public override double	Count { get { return 1; } }
		/// <summary>
		/// свойство - единица измерения
		/// </summary>
		public override string	CountUnit { get { return "шт."; } }
	}
}
