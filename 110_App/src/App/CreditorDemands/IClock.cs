/*
 * Exposes the current time as a property that an implementation supplies.
 */
using System;

namespace App.CreditorDemands
{
	public interface IClock
	{
		DateTime Now { get; }
	}
}
