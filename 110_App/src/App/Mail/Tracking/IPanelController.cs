/*
 * Controls a dialog host panel and reads, writes and refreshes the panel's title.
 */
namespace App.Mail.Tracking
{
	public interface IPanelController
	{
		IDialogHost Panel { get; set; }
		string ReadTitle();
		void WriteTitle(string title);
		void Refresh();
	}
}
