/*
 * Sync actions numbered zero to two, each tagged with a Description string attribute.
 */
using System.ComponentModel;

namespace Persistence
{
	public enum SyncAction
	{
		[Description("NotChange")]
		NotChanged = 0,

		[Description("Create")]
		Create = 1,

		[Description("Delete")]
		Delete = 2
	}
}
