/*
 * Three view modes numbered zero to two, with Default first.
 */
namespace Dialogs
{
	public enum ViewMode
	{
		Default = 0,
		Compact = 1,
		Detailed = 2
	}
}
