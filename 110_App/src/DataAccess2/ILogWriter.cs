/*
 * Writes formatted messages from a format string and arguments, and flushes.
 */
namespace DataAccess2
{
	public interface ILogWriter
	{
		void Flush();
		void Write(string format, params object[] args);
	}
}
