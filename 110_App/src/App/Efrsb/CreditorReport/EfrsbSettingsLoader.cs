/*
 * Produces the message settings for a procedure row. A missing or empty settings column gives a
 * new default object; otherwise the stored JSON is deserialized, and a failed parse is logged and
 * also replaced by defaults.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Efrsb;
using System;

namespace App.Efrsb.CreditorReport
{
    using log4net;
    using App.Resources;
    using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;

    internal class EfrsbSettingsLoader
	{
		public static ILog logger = LogManager.GetLogger(typeof(EfrsbSettingsLoader));

		public static EfrsbMessageSettingsInfo CreateDefaultSettings()
		{
			return new EfrsbMessageSettingsInfo();
		}

		public static EfrsbMessageSettingsInfo LoadFromMessage(ManagerProcedureRow message)
		{
			if (message.IsMessageSettingsNull() || string.IsNullOrEmpty(message.MessageSettings))
			{
				return CreateDefaultSettings();
			}
			return DeserializeSettings(message.MessageSettings);
		}

		/// <summary>
		/// No exception leaves this method: any parser exception is logged and a new default
		/// instance is returned instead.
		/// </summary>
		public static EfrsbMessageSettingsInfo DeserializeSettings(string json)
		{
			try
			{
				return JsonConvert.DeserializeObject<EfrsbMessageSettingsInfo>(json);
			}
			catch (Exception ex)
			{
				logger.Error(StringTable.CachedString5558(), ex);
			}
			return CreateDefaultSettings();
		}
	}

}
