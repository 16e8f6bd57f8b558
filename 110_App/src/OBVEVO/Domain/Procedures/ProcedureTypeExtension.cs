/*
 * Classifies ProcedureType values as for individuals or for legal entities, and maps each value to
 * and from a fixed Guid. GetGuid and GetProcedureTypeByGuid share the same seven Guids, so the
 * seven named types round-trip between them.
 */
using System;

namespace OBVEVO.Domain.Procedures
{
    public static class ProcedureTypeExtension
    {
        static public bool IsForPhysical(this ProcedureType procedureType)
        {
            // Only the three listed types count as for individuals. Every other value, Неизвестно
            // included, returns false.
            switch (procedureType)
            {
                case ProcedureType.Реструктуризация_Долгов:
                case ProcedureType.Реализация_Имущества:
                case ProcedureType.Умерший_должник:
                {
                    return true;
                }

                default:
                    return false;
            }
        }

        static public bool IsForJuradical(this ProcedureType procedureType)
        {
            // Неизвестно is excluded first because IsForPhysical returns false for it. Without
            // this check it would count as a legal-entity type.
            if (procedureType == ProcedureType.Неизвестно)
                return false;

            return !IsForPhysical(procedureType);
        }

        /// <summary>
        /// Возвращает Guid процедуры 
        /// (тот, с которым они хранятся в таблице процедур в БД)
        /// </summary>
        /// <returns></returns>
        static public Guid GetGuid(this ProcedureType procedureType)
        {
            switch (procedureType)
            {
                case ProcedureType.Наблюдение:
                    return new Guid("00000005-0000-0000-0000-000000000000");
                case ProcedureType.Конкурсное_Производство:
                    return new Guid("00000006-0000-0000-0000-000000000000");
                case ProcedureType.Внешнее_Управление:
                    return new Guid("00000007-0000-0000-0000-000000000000");
                case ProcedureType.Отсутствующий_Должник:
                    return new Guid("00000008-0000-0000-0000-000000000000");
                case ProcedureType.Реструктуризация_Долгов:
                    return new Guid("00000009-0000-0000-0000-000000000000");
                case ProcedureType.Реализация_Имущества:
                    return new Guid("0000000A-0000-0000-0000-000000000000");
                case ProcedureType.Умерший_должник:
                    return new Guid("0000000B-0000-0000-0000-000000000000");
                // Any value without its own case, such as Неизвестно, gets the Наблюдение Guid, so
                // converting that Guid back yields Наблюдение rather than Неизвестно.
                default:
                    return new Guid("00000005-0000-0000-0000-000000000000");
            }
        }

        static public ProcedureType GetProcedureTypeByGuid(Guid procedureTypeGuid)
        {
            if (procedureTypeGuid == new Guid("00000005-0000-0000-0000-000000000000")) return ProcedureType.Наблюдение;
            if (procedureTypeGuid == new Guid("00000006-0000-0000-0000-000000000000")) return ProcedureType.Конкурсное_Производство;
            if (procedureTypeGuid == new Guid("00000007-0000-0000-0000-000000000000")) return ProcedureType.Внешнее_Управление;
            if (procedureTypeGuid == new Guid("00000008-0000-0000-0000-000000000000")) return ProcedureType.Отсутствующий_Должник;
            if (procedureTypeGuid == new Guid("00000009-0000-0000-0000-000000000000")) return ProcedureType.Реструктуризация_Долгов;
            // Guid equality ignores hex letter case, so these lowercase forms match the uppercase
            // Guids built in GetGuid.
            if (procedureTypeGuid == new Guid("0000000a-0000-0000-0000-000000000000")) return ProcedureType.Реализация_Имущества;
            if (procedureTypeGuid == new Guid("0000000b-0000-0000-0000-000000000000")) return ProcedureType.Умерший_должник;

            // A Guid matching none of the seven, Guid.Empty included, maps to Неизвестно.
            return ProcedureType.Неизвестно;
        }
    }
}
