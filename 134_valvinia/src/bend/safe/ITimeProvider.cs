/*
 * Declares an abstraction that supplies the current date and time.
 */
using System;

namespace valvinia.bend.safe {
	public interface ITimeProvider {
		System.DateTime Now();
	}
}
