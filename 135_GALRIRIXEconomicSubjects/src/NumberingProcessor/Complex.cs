/*
 * Runs a template string through a sequence of processors in order, each rewriting it by
 * reference, and forwards a generation time to all of them.
 */
using System;
using System.Data.SqlClient;


namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
	public class Complex : ITemplated
	{
		protected System.Collections.Generic.IEnumerable<ITemplated> m_Processors;

		public virtual DateTime GenerationTime
		{
			set
			{                
				foreach (ITemplated processor in m_Processors)
				{
					processor.GenerationTime = value;
				}
			}
		}

		public virtual bool Process(ref string templated_number)
		{
			bool result = false;
			foreach(ITemplated processor in m_Processors)
			{
				processor.Process(ref templated_number);
			}
			return result;
		}
	}
}
