/*
 * Holds the arguments a progress callback receives, a message holder that wraps one fixed string,
 * and an adapter whose ProgressHandler delegate sends progress messages to a log4net logger.
 */
using System;
using System.Windows.Forms;
using log4net;

namespace OBVEVO.Common.CS.Common
{
	public class ProgressStopPauseEventArgs : EventArgs
	{
		public bool m_Pause;
		public bool m_Stop;
		
	}

	public class StringMessageBuilder : IMessageBuilder
	{
		#region copy from OBVEVO.Common.VB

		string  m_MessageText;

		public  StringMessageBuilder (string msg) { m_MessageText = msg; }

		public string MessageText
		{
			get
			{
					return m_MessageText;
			}
		}
		#endregion

	}
	public class Progress_log4net
	{
		public ILog m_Log;
		public  ProgressHandler m_ProgressHandler;
		
		public Progress_log4net( ILog log)
		{
			m_Log = log;
			// The delegate is bound to this instance's OnProgress, so any producer given
			// m_ProgressHandler writes its messages to m_Log.
			m_ProgressHandler = new ProgressHandler(OnProgress);
		}

		public Progress_log4net()
		{
			// The logger is named after the runtime type, so a subclass logs under its own name.
			m_Log = LogManager.GetLogger(this.GetType());
			m_ProgressHandler = new ProgressHandler(OnProgress);
		}

		public void OnProgress(ProgressStopPauseEventArgs e)
		{
			// Plain stop/pause arguments are ignored; an InfoProgressEventArgs is logged at Info
			// level and any other ProgressEventArgs at Error level.
			ProgressEventArgs pe = e as ProgressEventArgs;
			if ( pe != null)
			{
				if (pe as InfoProgressEventArgs != null)
				{
					m_Log.Info(pe.MessageText);
				}
				else
				{
					m_Log.Error(pe.MessageText);
				}
			}

		}
	}

}
