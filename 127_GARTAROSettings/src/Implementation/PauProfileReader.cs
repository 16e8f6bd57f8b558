/*
 * Reads a JSON profile file from the user's application data folder and caches two views of it:
 * the whole model and its AppSettings section. AmaProfileData falls back to built-in defaults
 * whenever the file cannot supply settings, while PauProfileModel returns null in that case.
 * ClearCache resets only the AppSettings cache.
 */
using GARTARO.Settings.Model;
using Newtonsoft.Json;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;

namespace GARTARO.Settings.Implementation {
	internal static class PauProfileReader {
		private static readonly ILog _log = LogManager.GetLogger(typeof(PauProfileReader));

		private static string _appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

		private static PauProfileAppSettings _pauProfileDataCache = null;

		private static PauProfileModel _pauProfileModel = null;

		internal static void ClearCache() {
			_pauProfileDataCache = null;
		}

		private static string _pauProfileTxtPath => Path.Combine(_appDataPath, "EvvoTo\\AMA\\pauProfile.txt");

		internal static PauProfileModel PauProfileModel {
			get {
				// Once loaded, the model stays cached. A missing file, empty content or a failed
				// parse returns null without caching anything, so each later call tries the file
				// again.
				if (_pauProfileModel != null || !File.Exists(_pauProfileTxtPath))
					return _pauProfileModel;

				try {
					var content = File.ReadAllText(_pauProfileTxtPath);
					if (string.IsNullOrEmpty(content))
						return _pauProfileModel;

					_pauProfileModel = JsonConvert.DeserializeObject<PauProfileModel>(content);
				}
				catch (Exception ex) {
					_log.Error("Не удалось прочитать данные из файла pauProfile.txt!", ex);
				}

				return _pauProfileModel;
			}
		}

		internal static PauProfileAppSettings AmaProfileData {
			get {
				if (_pauProfileDataCache == null) {
					if (File.Exists(_pauProfileTxtPath)) {
						// A failure while reading the file is outside the try and reaches the
						// caller. Only parse errors are logged, including a null top-level object.
						var content = File.ReadAllText(_pauProfileTxtPath);
						if (!string.IsNullOrEmpty(content)) {
							try {
								// If the file lacks "AppSettings", the defaults below are used.
								_pauProfileDataCache = JsonConvert.DeserializeObject<PauProfileModel>(content).AppSettings;
								if (_pauProfileDataCache != null)
									return _pauProfileDataCache;
							}
							catch (Exception ex) {
								_log.Error("Не удалось прочитать данные из файла pauProfile.txt!", ex);
							}
						}
					}

					// Reached when the file is missing or empty, parsing fails, or AppSettings is
					// absent. The defaults are cached, so the file is not read again until
					// ClearCache. Only the cost table is set, with dd.MM.yyyy keys listed newest
					// first.
					_pauProfileDataCache = new PauProfileAppSettings {
						IsShowExportProcedureFormatFNS = false,
						ElrolorOutcomesCost = new Dictionary<string, ElrolorPairCost> {
							{
								"01.07.2025", new ElrolorPairCost {
									CompanyCost = 1061.76M,
									PersonCost = 530.88M
								}
							},
							{
								"01.04.2024", new ElrolorPairCost {
									CompanyCost = 969.48M,
									PersonCost = 484.74M
								}
							},
							{
								"01.07.2021", new ElrolorPairCost {
									CompanyCost = 902.51M,
									PersonCost = 451.25M
								}
							},
							{
								"01.01.2019", new ElrolorPairCost {
									CompanyCost = 860.35M,
									PersonCost = 430.17M
								}
							}
						}
					};
				}

				return _pauProfileDataCache;
			}
		}
	}
}
