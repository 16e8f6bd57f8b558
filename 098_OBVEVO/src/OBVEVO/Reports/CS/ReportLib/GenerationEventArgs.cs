namespace OBVEVO.Reports.CS.ReportLib 
{
	using System;

	/// <summary>
	/// Аргументы события
	/// </summary>
	public class GenerationEventArgs : EventArgs 
	{
		/// <summary>
		/// Holds the completion percent that the event reports.
		/// </summary>
		private int _count;

		/// <summary>
        /// Создаются аргументы события
		/// </summary>
		/// <param name="count">процент выполнения</param>
		public GenerationEventArgs(int count) 
		{
			_count = count;
		}

		/// <summary>
		/// Возвращается процент выполнения
		/// </summary>
		public int Count => _count;
	}
}
