/*
 * Event arguments that carry a log file path, which is set only in the constructor.
 */
using System;

namespace OBVEVO.Data.CS.PGBackup
{
	public class PGUtilsLogCreatedEventArgs: EventArgs
	{
		public string LogFilePath { get; private set; }

		public PGUtilsLogCreatedEventArgs(string logFilePath)
		{
			this.LogFilePath = logFilePath;
		}
	}
}
