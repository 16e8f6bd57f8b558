/*
 * Reads labels, names and keyed values, writes a value, and exposes a settable log writer field.
 */
namespace DataAccess2
{
	public interface IFieldSource
	{
		ILogWriter Field { get; set; }
		string ReadLabel();
		string ReadValue(string key);
		void WriteValue(string value);
		void Reset();
		string ReadName();
		string ReadValue(string key, string defaultValue = null);
	}
}
