/*
 * Provides one shared AmaSettings instance, created on first access of AMASettings and reused
 * after that.
 */
using GARTARO.Settings.Interfaces;
using GARTARO.Settings.Implementation;

namespace GARTARO.Settings {
	public static class CommonSettings {
		private static ISettings _amaSettings;

		public static ISettings AMASettings => _amaSettings ?? (_amaSettings = new AmaSettings());
	}
}
