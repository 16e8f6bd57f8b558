/*
 * Describes text lines, each with float X, Y and Length and an enabled flag, and a text location
 * that holds them in a settable, non-generic IList.
 */
using System;
using System.Collections;

namespace GALRIRIX.PrintEnvelope.CustomBlank {
	public interface ITextLineLocation {
		event EventHandler OnChange;

		float X { get; set; }

		float Y { get; set; }

		float Length { get; set; }

		bool Enabled { get; set; }

		ITextLineLocation Clone();
	}

	public interface ITextLocation {
		IList Lines { get; set; }

		void Add(ITextLineLocation textLocation);

		void Remove(ITextLineLocation textLocation);

		ITextLocation Clone();
	}
}
