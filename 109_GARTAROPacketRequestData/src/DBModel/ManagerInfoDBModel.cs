/*
 * Extends ManagerInfo with internal database-only fields: the manager's name parts, the SRO full
 * and short names, a signature image and a declension record id.
 */
using System;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Data.DBModel
{
    internal class ManagerInfoDBModel : ManagerInfo
    {
 
        internal string FirstName { get; set; }
        internal string LastName { get; set; }
        internal string MiddleName { get; set; }

        internal string SroFullName { get; set; }
        internal string SroShortName { get; set; }

        internal byte[] SignImage { get; set; }

        internal Guid DeclensionId { get; set; }

    }
}
