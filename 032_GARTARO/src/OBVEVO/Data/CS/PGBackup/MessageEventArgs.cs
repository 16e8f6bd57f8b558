/*
 * Event arguments that carry one settable text message to subscribers.
 */
using System;

namespace OBVEVO.Data.CS.PGBackup
{
	public class MessageEventArgs: EventArgs
	{
		public string Message { get; set; }

		public MessageEventArgs(string message)
		{
			this.Message = message;
		}
	}
}
