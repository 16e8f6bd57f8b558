namespace GARTARO.Settings.Interfaces {
	/// <summary>
	/// All settings of the program in one type: callers read the profile switches straight from CommonSettings.AMASettings.
	/// </summary>
	public interface ISettings : IAMAPSettings, IEditionSettings {
	}
}
