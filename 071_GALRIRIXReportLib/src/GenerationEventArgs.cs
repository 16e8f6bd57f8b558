/*
 * Carries a step count: the total at start, or the steps added later.
 */
using System;

namespace GALRIRIX.ReportLib
{
	public class GenerationEventArgs: EventArgs
	{
		private int _count;
		public GenerationEventArgs(int count)
		{
			_count = count;
		}
		public int Count
		{
			get { return _count; }
		}
	}
}
