/*
 * Returns the EnvelopeMetrics for an envelope size. CustomBlank takes the custom blank manager's
 * metrics at its current index; other sizes index PrintEnvelopeManager.EnvelopesMetrics, with null
 * when out of range.
 */
using log4net;

namespace GALRIRIX.PrintEnvelope
{
	public class Factory
	{
        protected static ILog log =  log4net.LogManager.GetLogger(typeof(Factory));

		/// <summary>
		/// Создание метрик для конверта
		/// </summary>
		/// <param name="size">тип размера конверта</param>
		/// <returns>метрика конверта</returns>
		public static EnvelopeMetrics Metrics(EnvelopeSize size)
		{
            log.DebugFormat("Metrics({0})", size);
            if (size == EnvelopeSize.CustomBlank)
			{
				CustomBlank.Manager manager = CustomBlank.Manager.Instance;
				int	currIndex = manager.CurrentIndex;
                log.DebugFormat("CustomBlank.Manager.Instance.Metrics.Length={0}", manager.Metrics.Length);
			    log.DebugFormat("iBlank={0}", currIndex);
                return manager.Metrics[currIndex];
			}
			
			// The enum's numeric value is the array position, so the enum order must match
			// EnvelopesMetrics.
			int idx = (int)size;
			if (idx < 0 || idx >= PrintEnvelopeManager.EnvelopesMetrics.Length)
				return null;
			return	PrintEnvelopeManager.EnvelopesMetrics[idx];	
		}
	}
}
