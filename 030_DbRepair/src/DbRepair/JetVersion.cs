/*
 * Lists Jet and Access engine versions; Unknown is -1, so Jet3 is 0.
 */
using System.Data.Common;

namespace DbRepair
{
	public enum JetVersion
	{
		Unknown = -1,
		Jet3,
		Jet4,
		Jet5,
		Access2010,
		Access2013,
		Access2016,
		Access2019,
	}


}
