/*
 * Adds a datamart offer permission flag and an Inn string to ManagerInfo.
 */
#region using

using System;

using GARTARO.Domain;

#endregion

namespace OBVEVO.DataExchange
{
    public class DataTransferManagerInfo : ManagerInfo
    {
        public bool AllowDatamartOffert { get; set; }

        public String Inn { get; set; }
    }
}
