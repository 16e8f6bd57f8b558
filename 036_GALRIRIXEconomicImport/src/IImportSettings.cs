/*
 * Options for one import run: the home object, the checker, panel selection, the source file, the
 * wizard title, the recent-settings directory, and the help link and button settings.
 */
using OBVEVO.Common.CS;

namespace GALRIRIX.Economic.Import
{
	public interface IImportSettings
	{
		bool NotShowOptUpdateContragents { get; set; }

		bool ShowMerger { get; set; }
		IHomeBase Home {get; set;}
		IChecker Checker {get; set;}
		ISelectPanelItem SelectPanelItem { get; set;}
		string PathToDirectoryWithRecentSettings {get; set;}
		string TitleWizard { get; set; }
		string SourceFile {get; set;}
		bool IsButtonHelpVisible { get; set; }
		string TextLinkHelp { get; set; }
		string CmdLinkHelp { get; set; }
		string CmdButtonHelp { get; set; }
	}
}
