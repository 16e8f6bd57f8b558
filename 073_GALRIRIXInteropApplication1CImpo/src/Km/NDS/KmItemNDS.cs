namespace GALRIRIX.Interop.Application1C.Import.Km.NDS
{
	/// <summary>
	/// Описание КМ - НДС
	/// </summary>
	internal class KmItemNDS : KmItem
	{
		/// <summary>
		/// конструктор
		/// </summary>
		public KmItemNDS():base()
		{
		}
		/// <summary>
		/// тип КМ
		/// </summary>
		public override typeKM	TypeKM { get { return typeKM.NDS; } }
		/// <summary>
		/// количество равно нулю
		/// </summary>
		public override double	Count	{ get { return 0; } }
		/// <summary>
		/// кооличество измеряется в рублях
		/// </summary>
		public override string	CountUnit { get { return "рубль"; } }
	}
}
