/*
 * Filter item tied to a spec: its title and id both come from the spec's title, the title setter
 * ignores the value, and the required tables are asked of the spec.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	[Serializable]
	abstract public class FieldFilter : CustomFilterItem
	{
		public override string Title
		{
			get { return Specification.Title; }
			set {}
		}

		public override void GetMandatoryTables(Hashtable TableNames)
		{
			Specification.GetMandatoryTables (TableNames);
		}

		public override string id
		{
			get { return Specification.Title; }
        }

        protected FieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }

        protected FieldFilter()
        {
        }
    }
}
