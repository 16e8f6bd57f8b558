/*
 * Name lookup by id, where names and display names each have an overload with a default string,
 * plus formatting and document code registration.
 */
using System;
using App.Calendar2;

namespace Persistence
{
	public interface IRecordNameProvider
	{
		string GetName(Guid id);
		string GetName(Guid id, string defaultName);
		string GetDisplayName(Guid id);
		string GetDisplayName(Guid id, string defaultName);
		string Format(Guid id, string format);
		string FormatWithDefault(Guid id, string defaultValue);
		void Register(DocumentCode code);
	}
}
