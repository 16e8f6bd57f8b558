/*
 * Holds separate incoming and outgoing numbering settings. Each is created on first read.
 */
namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// Summary description for FullNumberingSettings.
	/// </summary>
	public class FullNumberingSettings : IFullNumberingSettings
	{
		private INumberingSettings _IncomingNumberingSettings;
		public INumberingSettings IncomingNumberingSettings
		{
			get
			{
				// Two independent instances are used, so a change to the incoming settings does
				// not affect the outgoing ones.
				if (_IncomingNumberingSettings == null)
					_IncomingNumberingSettings = new NumberingSettings();
				return _IncomingNumberingSettings;
			}
		}

		private INumberingSettings _OutcomingNumberingSettings;
		public INumberingSettings OutcomingNumberingSettings
		{
			get
			{
				if (_OutcomingNumberingSettings == null)
					_OutcomingNumberingSettings = new NumberingSettings();
				return _OutcomingNumberingSettings;
			}
		}

    public FullNumberingSettings()
    {
    }
	}
}
