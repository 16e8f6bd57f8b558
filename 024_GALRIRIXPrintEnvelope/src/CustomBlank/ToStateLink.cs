namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	/// <summary>
	/// Класс для построения спецификации для полей: 
	///Республика/край/область
	/// места назначения
	/// </summary>
	public class ToStateLink
	{
		/// <summary>
		/// Описыает имя полей
		/// </summary>
		public const string Name = "Республика/край/область места назначения";

		/// <summary>
		/// Инициализация спецификации для полей: 
		///Республика/край/область
		/// места назначения
		/// </summary>
		public static IFieldSpecification CreateSpecification()
		{
			// The field starts disabled; only the single normal line location below is switched
			// on.
			FieldSpecification result = new FieldSpecification();
			result.Enabled = false;
			result.FontName = "Verdana";
			result.MaxFontHeight = 5;
			result.MinFontHeight = 3;
			result.Color = System.Drawing.Color.FromArgb(0, 100, 255);
			result.Name = Name;

			TextLineLocation location = new TextLineLocation();
			location.Enabled = true;
			// X, Y and Length share the font's millimetre units, so this line is 64.5 mm long
			// starting at (85, 63.5).
			location.Length = 64.5f;
			location.X = 85f;
			location.Y = 63.5f;

			result.NormalLocation.Add(location);

			return result;
		}

		/// <summary>
		/// Заполнение информационного поля данными
		/// </summary>
		public static InfoField CreateInfoField(string value, WrapType wrap)
		{
			// The third argument is always false for this field.
			return new InfoField(value, wrap, false);
		}
	}
}
