/*
 * Describes a field on a page: its location from IFieldLocation, color, font name, a float
 * font-height range, bold and italic flags, alignment, expected character count and an OnChange
 * event.
 */
using System;

namespace GALRIRIX.PrintEnvelope.CustomBlank {
	public interface IFieldSpecification : IFieldLocation {
		event EventHandler OnChange;

		System.Drawing.Color Color { get; set; }

		float MaxFontHeight { get; set; }

		float MinFontHeight { get; set; }

		string FontName { get; set; }

		bool Bold { get; set; }

		bool Italic { get; set; }

		bool TryNormal { get; set; }

		bool Enabled { get; set; }

		string Name { get; set; }

		FieldContentAlignment Align { get; set; }

		int ExpectedCountOfChars { get; set; }

		bool IsCloned { get; set; }

		IFieldSpecification Clone();
	}
}
