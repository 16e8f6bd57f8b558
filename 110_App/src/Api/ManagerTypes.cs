/*
 * Converts manager-type display strings from StringTable into AMAManagerType codes and back, and
 * gives court documents unique file paths. FormatRegistry fills three static tables once in its
 * static constructor. GetFormatCode first swaps an alias for its canonical name, then tries
 * case-insensitive regex patterns for special types, then trims a trailing parenthetical and looks
 * the name up by exact match. CourtDocDeduplicator keys CourtDocInfo objects by FilePath and
 * renames clashes in place through FileNameSequencer.BumpFileName.
 */
using System.Collections.Generic;
using System.Linq;
using GARTARO.Domain;
using App.CreditorDemands;
using App.Resources;
namespace Api
{
	public static class FormatRegistry
	{
		/// <summary>
		/// One display name per type. GetFormatName reads it directly, while GetFormatCode scans
		/// the values with exact, case-sensitive comparison.
		/// </summary>
		private static Dictionary<AMAManagerType, string> _managerTypes;
		private static Dictionary<string, string> _managerTypesMap;

		/// <summary>
		/// Keys are regex patterns, not names. The two target types have no entry in _managerTypes,
		/// so GetFormatName returns null for their codes.
		/// </summary>
		private static Dictionary<string, AMAManagerType> _specialTypes;


		/// <summary>
		/// Dictionary.Add throws on a repeated key, so two equal StringTable texts would make the
		/// type initializer fail on first use.
		/// </summary>
		static FormatRegistry ()
		{
			InitializeManagerTypes ();
			InitializeManagerTypesMap ();
			InitializeSpecialManagerTypes ();
		}

		private static void InitializeManagerTypes ()
		{
			_managerTypes = new Dictionary<AMAManagerType, string> ();
			_managerTypes.Add (AMAManagerType.ApparatusManager, StringTable.LocalText544 ());
			_managerTypes.Add (AMAManagerType.ArbitManager, StringTable.LocalText545 ());
			_managerTypes.Add (AMAManagerType.CreditorManager, StringTable.LocalText546 ());
			_managerTypes.Add (AMAManagerType.ManagerSro, StringTable.LocalText547 ());
			_managerTypes.Add (AMAManagerType.TemporaryManager, StringTable.LocalText548 ());
			_managerTypes.Add (AMAManagerType.ExecutiveManager, StringTable.LocalText549 ());
			_managerTypes.Add (AMAManagerType.FinancialManager, StringTable.LocalText550 ());
			_managerTypes.Add (AMAManagerType.Imprisoned, StringTable.LocalText551 ());
			_managerTypes.Add (AMAManagerType.AROLiquidators, StringTable.LocalText552 ());
			_managerTypes.Add (AMAManagerType.KLManagerInspection, StringTable.LocalText553 ());
			_managerTypes.Add (AMAManagerType.KLManagerOperationalControl, StringTable.LocalText554 ());
			_managerTypes.Add (AMAManagerType.KLManagerAccreditation, StringTable.LocalText555 ());
		}

		private static void InitializeManagerTypesMap ()
		{
			_managerTypesMap = new Dictionary<string, string>();
			// Both aliases point at names that _managerTypes also holds, so an aliased input
			// resolves to AROLiquidators or KLManagerInspection unless a special pattern matches
			// first.
			_managerTypesMap.Add(StringTable.LocalText556 (), StringTable.LocalText552 ());
			_managerTypesMap.Add (StringTable.LocalText557 (), StringTable.LocalText553 ());
		}

		private static void InitializeSpecialManagerTypes ()
		{
			_specialTypes = new Dictionary<string, AMAManagerType>();
			_specialTypes.Add (StringTable.LocalText558 (), AMAManagerType.AROLiquidatorsSO);
			_specialTypes.Add (StringTable.LocalText559 (), AMAManagerType.AROLiquidatorsSU);
		}

		private static string FormatTypeString (string typeName)
		{
			// Everything from the first '(' to the end is cut, suffix included; characters before
			// it, such as a space, stay.
			if (typeName.EndsWith (StringTable.ManagerTypeSuffix ()) && typeName.Contains('(')) {
				int beginIndex = typeName.IndexOf ('(');
				typeName = typeName.Remove (beginIndex, typeName.Length - beginIndex);
			}
			return typeName;
		}

		private static AMAManagerType DetectSpecialManagerType(string value)
		{
			// The first pattern that matches in dictionary order wins. ApparatusManager serves as
			// the no-match value, so it can never be reported as a special type.
			foreach (KeyValuePair<string, AMAManagerType> valuePair in _specialTypes) { 
				var regex = new System.Text.RegularExpressions.Regex (valuePair.Key,System.Text.RegularExpressions.RegexOptions.IgnoreCase);
				if (regex.Match (value).Success) {
					return valuePair.Value;
				}
			}
			return AMAManagerType.ApparatusManager;
		}

		public static int GetFormatCode (string managerType)
		{
			// ContainsKey throws ArgumentNullException on null, so managerType must not be null.
			if (_managerTypesMap.ContainsKey (managerType)) {
				managerType = _managerTypesMap [managerType];
			}

			var detectedType = DetectSpecialManagerType (managerType);
			if (detectedType != AMAManagerType.ApparatusManager) {
				return (int)detectedType;
			}

			managerType = FormatTypeString (managerType);
			foreach (AMAManagerType key in _managerTypes.Keys) {
				if (managerType.Equals (_managerTypes [key])) {
					return (int)key;
				}
			}
			return (int)AMAManagerType.Undefined;
		}

		/// <summary>
		/// Any int is cast without a range check, and codes with no display name yield null.
		/// </summary>
		public static string GetFormatName(int managerType)
		{
			if (_managerTypes.ContainsKey((AMAManagerType)managerType))
			{
				return _managerTypes[(AMAManagerType)managerType];
			}
			return null;
		}
	}

	public class CourtDocDeduplicator
	{
		/// <summary>
		/// Renames in place: a document whose path is taken gets BumpFileName applied until the
		/// path is free. For example, three documents at p end up as p, Bump(p) and Bump(Bump(p)).
		/// Null input gives an empty dictionary.
		/// </summary>
		public static Dictionary<string, CourtDocInfo> IndexByPath(IEnumerable<CourtDocInfo> docInfo)
		{
			var files = new Dictionary<string, CourtDocInfo>();
			if (docInfo != null)
			{
				foreach (var info in docInfo)
				{
					while (files.ContainsKey(info.FilePath))
					{
						info.FilePath = FileNameSequencer.BumpFileName(info.FilePath);
					}
					
					files.Add(info.FilePath, info);
				}
			}
			return files;
		}

		/// <summary>
		/// Renames documents of the first set whose path is a key of the second, bumping until the
		/// name is free in both. The returned dictionary keeps the keys from the first IndexByPath
		/// call, so a renamed document's key no longer equals its FilePath.
		/// </summary>
		public static Dictionary<string, CourtDocInfo> IndexByPathExcluding(IEnumerable<CourtDocInfo> docInfoKad, IEnumerable<CourtDocInfo> docInfoLocal)
		{
            var files1 = IndexByPath(docInfoKad);
            var files2 = IndexByPath(docInfoLocal);

			foreach (var doc in files1.Values)
            {
				var newFileName = doc.FilePath;
				while (files2.ContainsKey(newFileName))
                {
					do
					{
						newFileName = FileNameSequencer.BumpFileName(newFileName);
					}
					while (files1.ContainsKey(newFileName));
				}

                doc.FilePath = newFileName;
            }
            
            return files1;
        }

        /// <summary>
        /// Duplicates are renamed, not dropped, so the count equals the input count.
        /// </summary>
        public static IEnumerable<CourtDocInfo> DistinctPaths(IEnumerable<CourtDocInfo> docInfo)
		{
			return IndexByPath(docInfo).Values;
		}

		public static IEnumerable<CourtDocInfo> DistinctPathsExcluding(IEnumerable<CourtDocInfo> docInfoKad, IEnumerable<CourtDocInfo> docInfoLocal)
		{
			return IndexByPathExcluding(docInfoKad, docInfoLocal).Values;
		}
	}
}
