/*
 * Supplies the claim queue choices offered for a procedure type, each a display Name paired with a
 * Queue and Part code. GetClaims picks one of several fixed lists by procedure group and two
 * flags, and ToString returns Name so combo boxes can show it. Every call builds fresh arrays and
 * objects, so callers may keep or alter them without affecting later calls.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using ManagerProcedureType = OBVEVO.Data.DBCommon.ManagerProcedureType;

namespace GARTARO.Data.CS.DebtorWorkers.RegisterWorkerClaim
{
    public class QueueClaimInfo
    {
        /// <summary>
        /// The lists below use 1–3 and 10 for registry claims and 11–15 for current claims.
        /// </summary>
        public byte Queue { get; set; }
        /// <summary>
        /// The lists below use 0 in current-claim lists, 1 for undivided queues and 1–4 for the
        /// split ones.
        /// </summary>
        public byte Part { get; set; }
        public string Name { get; set; }

        public override string ToString()
        {
            return Name;
        }

        /// <summary>
        /// isCurrentRegistry is checked before isBuilding, so with both true the current-claim list
        /// wins and isBuilding has no effect. Any procedure type outside the two case groups throws
        /// a plain Exception.
        /// </summary>
        public static QueueClaimInfo[] GetClaims(ManagerProcedureType procedureType, bool isCurrentRegistry = false,
            bool isBuilding = false)
        {
            switch (procedureType)
            {
                case ManagerProcedureType.CompetitiveProceedingsNew:
                case ManagerProcedureType.AbsentDebtorNew:
                case ManagerProcedureType.ObservationNew:
                case ManagerProcedureType.DebtRestructuring:
                case ManagerProcedureType.ExternalManagementNew:
                case ManagerProcedureType.PropertyRealization:
                case ManagerProcedureType.DeceasedDebtor:
                    // Current claims here are five undivided entries, Queue 11 to 15, each with
                    // Part 0.
                    if (isCurrentRegistry)
                        return new[]
                        {
                            new QueueClaimInfo {Name = "первой очереди", Queue = 11, Part = 0},
                            new QueueClaimInfo {Name = "второй очереди", Queue = 12, Part = 0},
                            new QueueClaimInfo {Name = "третьей очереди", Queue = 13, Part = 0},
                            new QueueClaimInfo {Name = "четвертой очереди", Queue = 14, Part = 0},
                            new QueueClaimInfo {Name = "пятой очереди", Queue = 15, Part = 0}
                        };
                    // The building variant has ten entries. Third-queue rows carry Queue 10 and
                    // fourth-queue rows carry Queue 3, each split into Parts 1 to 4; for example,
                    // the last third-queue row is Queue 10, Part 4.
                    if (isBuilding)
                    {
                        return new[]
                        {
                            new QueueClaimInfo {Name = "первой очереди", Queue = 1, Part = 1},
                            new QueueClaimInfo {Name = "второй очереди", Queue = 2, Part = 1},
                            new QueueClaimInfo {Name = "третьей очереди (обеспеченные залогом)", Queue = 10, Part = 1},
                            new QueueClaimInfo {Name = "третьей очереди (не обеспеченные залогом)", Queue = 10, Part = 2},
                            new QueueClaimInfo {Name = "третьей очереди (мораторные проценты)", Queue = 10, Part = 3},
                            new QueueClaimInfo {Name = "третьей очереди (штрафные санкции)", Queue = 10, Part = 4},
                            new QueueClaimInfo
                                {Name = "четвертой очереди (обеспеченные залогом)", Queue = 3, Part = 1},
                            new QueueClaimInfo
                                {Name = "четвертой очереди (не обеспеченные залогом)", Queue = 3, Part = 2},
                            new QueueClaimInfo
                                {Name = "четвертой очереди (мораторные проценты)", Queue = 3, Part = 3},
                            new QueueClaimInfo {Name = "четвертой очереди (штрафные санкции)", Queue = 3, Part = 4}
                        };
                    }

                    // The default registry list has six entries: queues 1 and 2 whole (Part 1),
                    // and queue 3 split into Parts 1 to 4.
                    return new[]
                    {
                        new QueueClaimInfo {Name = "первой очереди", Queue = 1, Part = 1},
                        new QueueClaimInfo {Name = "второй очереди", Queue = 2, Part = 1},
                        new QueueClaimInfo {Name = "третьей очереди (обеспеченные залогом)", Queue = 3, Part = 1},
                        new QueueClaimInfo {Name = "третьей очереди (не обеспеченные залогом)", Queue = 3, Part = 2},
                        new QueueClaimInfo {Name = "третьей очереди (мораторные проценты)", Queue = 3, Part = 3},
                        new QueueClaimInfo {Name = "третьей очереди (штрафные санкции)", Queue = 3, Part = 4}
                    };
                // Procedures of the earlier law have four current-claim queues and no building
                // variant.
                case ManagerProcedureType.AbsentDebtor:
                case ManagerProcedureType.CompetitiveProceedings:
                case ManagerProcedureType.Observation:
                case ManagerProcedureType.ExternalManagement:
                    if (isCurrentRegistry)
                        return new[]
                        {
                            new QueueClaimInfo {Name = "первой очереди", Queue = 11, Part = 0},
                            new QueueClaimInfo {Name = "второй очереди", Queue = 12, Part = 0},
                            new QueueClaimInfo {Name = "третьей очереди", Queue = 13, Part = 0},
                            new QueueClaimInfo {Name = "четвертой очереди", Queue = 14, Part = 0}
                        };
                    // This group's registry list matches the default list above, entry for entry.
                    return new[]
                    {
                        new QueueClaimInfo {Name = "первой очереди", Queue = 1, Part = 1},
                        new QueueClaimInfo {Name = "второй очереди", Queue = 2, Part = 1},
                        new QueueClaimInfo {Name = "третьей очереди (обеспеченные залогом)", Queue = 3, Part = 1},
                        new QueueClaimInfo {Name = "третьей очереди (не обеспеченные залогом)", Queue = 3, Part = 2},
                        new QueueClaimInfo {Name = "третьей очереди (мораторные проценты)", Queue = 3, Part = 3},
                        new QueueClaimInfo {Name = "третьей очереди (штрафные санкции)", Queue = 3, Part = 4}
                    };
                // Reached for every ManagerProcedureType value not listed above;
                // RegisterWorkerClaimVM gets this exception from its constructor.
                default:
                    throw new System.Exception("Процедура не найдена!");
            }
        }
    }
}
