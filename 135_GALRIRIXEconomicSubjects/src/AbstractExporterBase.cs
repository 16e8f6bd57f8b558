/*
 * Exports a collection of subjects while reporting progress through LongProcess. Each constructor
 * fixes the sequence to walk and the count used as the progress total. Subclasses implement Do and
 * build their start, per-item and finish messages through the protected factory methods. Each
 * message builder works out its text only when MessageText is read, from the subject and number it
 * stored.
 */
using System;
using System.Collections;
using OBVEVO.Common.CS.Common;

namespace GALRIRIX.Economic.Subjects
{
	public abstract class AbstractExporterBase : LongProcess
	{
		protected IEnumerable m_Subjects;
		protected int m_Count;
		public abstract override void Do();

		/// <summary>
		/// Count is stored as given and never checked against the sequence. It only sets the
		/// progress total shown to the user.
		/// </summary>
		public AbstractExporterBase(IEnumerable Subjects, int Count)
		{
			m_Subjects = Subjects;
			m_Count = Count;
		}

		public AbstractExporterBase(IList Subjects)
		{
			m_Subjects = Subjects;
			m_Count = Subjects.Count;
		}

		public AbstractExporterBase(IESHome home)
		{
			IList list = home.EconomicItems;
			m_Subjects = list;
			m_Count = list.Count;
		}

		/// <summary>
		/// Pairs the running item number with the subject's list name, as in "3 : &lt;name&gt;".
		/// </summary>
		private class InfoMessage : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			private ISubject m_Subject;
			private int m_NumberObject;
			public InfoMessage(ISubject em, int num)
			{
				m_Subject = em;
				m_NumberObject = num;
			}
			public string MessageText
			{
				get
				{
					return String.Format("{0} : <{1}>", 
						m_NumberObject, SubjectUtil.NameForList(m_Subject));
				}
			}
		}
		private class FinishMessage : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			public FinishMessage()
			{ }
			public string MessageText
			{
				get
				{
					return "Экспортировано всё";
				}
			}
		}
		private class StartMessage : OBVEVO.Common.CS.Common.IMessageBuilder
		{
			private int m_Count;
			public StartMessage(int count)
			{
				m_Count = count;
			}
			public string MessageText
			{
				get
				{
					return String.Format("Начинаю экспорт ({0} {1})", 
						m_Count, OBVEVO.Common.CS.WordEnding.Objects.GetWordEnding(m_Count));
				}
			}
		}

		protected IMessageBuilder CreateInfoMessage(ISubject em, int num)
		{
			return new InfoMessage(em, num);
		}
		protected IMessageBuilder CreateFinishMessage()
		{
			return new FinishMessage();
		}
		/// <summary>
		/// Virtual so that file exporters can return a start message that also names the target
		/// file.
		/// </summary>
		protected virtual IMessageBuilder CreateStartMessage()
		{
			return new StartMessage(m_Count);
		}
	}
}
