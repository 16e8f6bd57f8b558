/*
 * Carries one record of registry values as settable properties, with no logic or validation, so
 * callers must set and check every value themselves.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.Data.CS.ImportBankStatement.DataModels
{
    public class DataCreditorRegistry
    {
        public Guid ContactId { get; set; }
        public short Queue { get; set; }
        /// <summary>
        /// Part is a byte, so it holds only 0 to 255, and Queue is a short.
        /// </summary>
        public byte Part { get; set; }
        public Guid RegistryId { get; set; }
        public Guid RootId { get; set; }
        public Guid ManprocId { get; set; }
        public DateTime DateIn { get; set; }
        public string Note { get; set; }
        public int NumberLine { get; set; }
    }
}
