/*
 * Abstracts reading the current time behind a single Now() call.
 */
using System;
namespace valvinia.bend.safe {
	public interface ITimeProvider {
		System.DateTime Now();
	}
}
