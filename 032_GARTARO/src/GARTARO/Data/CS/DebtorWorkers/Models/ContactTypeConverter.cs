/*
 * Maps ContactType values to fixed Guid ids and back, using an id's position in one list as the
 * enum's integer value.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public static class ContactTypeConverter
    {
        /// <summary>
        /// Nine ids in enum order; inserting or reordering an entry shifts every mapping after it.
        /// </summary>
        private static List<Guid> Types = new List<Guid>
        {
            Guid.Parse("00000001-0000-0000-0000-000000000000"),
            Guid.Parse("00000002-0000-0000-0000-000000000000"),
            Guid.Parse("00000003-0000-0000-0000-000000000000"),
            Guid.Parse("00000004-0000-0000-0000-000000000000"),
            Guid.Parse("00000005-0000-0000-0000-000000000000"),
            Guid.Parse("00000006-0000-0000-0000-000000000000"),
            Guid.Parse("00000009-0000-0000-0000-000000000000"),
            Guid.Parse("0000000A-0000-0000-0000-000000000000"),
            Guid.Parse("0000000B-0000-0000-0000-000000000000")
        };

        /// <summary>
        /// Indexes the list by the enum's integer; a value outside 0–8 makes the List indexer throw
        /// ArgumentOutOfRangeException.
        /// </summary>
        public static Guid GetTypeId(this ContactType type)
        {
            return Types[(int)type];
        }

        /// <summary>
        /// IndexOf returns the first match, so the third id gives (ContactType)2; an unknown id
        /// yields -1 and the method throws.
        /// </summary>
        public static ContactType GetContactType(this Guid typeId)
        {
            var index = Types.IndexOf(typeId);
            if (index >= 0)
                return (ContactType) index;
            throw new ArgumentOutOfRangeException("typeId", "Такого типа контрагента не существует");
        }
    }
}
