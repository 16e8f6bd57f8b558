/*
 * Names three kinds of wrapping: Word, Char and Line.
 */
using System;

namespace GALRIRIX.PrintEnvelope.CustomBlank {
	public enum WrapType {
		Word,
		Char,
		Line
	}
}
