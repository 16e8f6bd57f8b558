/*
 * Adds two flags to UserDataExchangeSettings and can be built from an existing settings object by
 * copying each same-named property through reflection. A null argument throws at the GetType call.
 */
namespace GARTARO.Domain
{
	public class DataExchangeSettingsExtended : UserDataExchangeSettings
	{
		public bool DatamartAccept { get; set; }
		public bool GalteNorAccept { get; set; }
		public DataExchangeSettingsExtended() { }
		public DataExchangeSettingsExtended(UserDataExchangeSettings settings)
		{
			var settingsType = settings.GetType();
			var thisType = GetType();

			// Looks properties up on the argument's runtime type, so the two extra flags are
			// copied only when it is itself an extended instance; otherwise they stay false.
			// Reference values such as BackgroundTasksSettings are shared, not cloned.
			foreach (var property in thisType.GetProperties())
			{
				var propInfo = settingsType.GetProperty(property.Name);
				if (propInfo != null)
					property.SetValue(this, propInfo.GetValue(settings));
			}
		}
	}
}
