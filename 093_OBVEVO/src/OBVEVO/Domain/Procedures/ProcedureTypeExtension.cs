/*
 * Maps the ProcedureType values to a person or entity category and to fixed Guid identifiers, and
 * maps those identifiers back. IsForJuradical is built on IsForPhysical. GetGuid and
 * GetProcedureTypeByGuid use the same seven identifiers, so for the seven listed types converting
 * to a Guid and back returns the starting value.
 */
using System;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Расширения для типов дел о банкротстве
    /// </summary>
    public static class ProcedureTypeExtension
    {
        /// <summary>
        /// Признак что процедура применяется для физического лица
        /// </summary>
        public static bool IsForPhysical(this ProcedureType procedureType)
        {
            // Only these three values count as physical; every other value, Неизвестно included,
            // returns false.
            switch (procedureType)
            {
                case ProcedureType.Умерший_должник:
                case ProcedureType.Реализация_Имущества:
                case ProcedureType.Реструктуризация_Долгов:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Признак что процедура применяется для юридического лица
        /// </summary>
        public static bool IsForJuradical(this ProcedureType procedureType)
        {
            // Неизвестно is excluded first because it also fails IsForPhysical and would otherwise
            // be counted as juridical.
            switch (procedureType)
            {
                case ProcedureType.Неизвестно:
                    return false;
                default:
                    // Any value other than Неизвестно and the three physical types returns true,
                    // so a new enum member is treated as juridical unless it is added to
                    // IsForPhysical.
                    return !IsForPhysical(procedureType);
            }
        }

        /// <summary>
        /// Возвращает идентификатор типа процедуры
        /// </summary>
        public static Guid GetGuid(this ProcedureType procedureType)
        {
            // Each case returns a distinct fixed identifier that GetProcedureTypeByGuid below
            // checks for.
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
                // Неизвестно and any unlisted value get the same Guid as Наблюдение, so
                // GetProcedureTypeByGuid turns them back into Наблюдение, not Неизвестно.
                default:
                    return new Guid("00000005-0000-0000-0000-000000000000");
            }
        }

        /// <summary>
        /// Получить тип процедуры по идентификации
        /// </summary>
        public static ProcedureType GetProcedureTypeByGuid(Guid procedureTypeGuid)
        {
            // The identifiers are compared in turn, and the first match decides the type.
            if (procedureTypeGuid == new Guid("00000005-0000-0000-0000-000000000000"))
            {
                return ProcedureType.Наблюдение;
            }

            if (procedureTypeGuid == new Guid("00000006-0000-0000-0000-000000000000"))
            {
                return ProcedureType.Конкурсное_Производство;
            }

            if (procedureTypeGuid == new Guid("00000007-0000-0000-0000-000000000000"))
            {
                return ProcedureType.Внешнее_Управление;
            }

            if (procedureTypeGuid == new Guid("00000008-0000-0000-0000-000000000000"))
            {
                return ProcedureType.Отсутствующий_Должник;
            }

            if (procedureTypeGuid == new Guid("00000009-0000-0000-0000-000000000000"))
            {
                return ProcedureType.Реструктуризация_Долгов;
            }

            if (procedureTypeGuid == new Guid("0000000A-0000-0000-0000-000000000000"))
            {
                return ProcedureType.Реализация_Имущества;
            }

            if (procedureTypeGuid == new Guid("0000000B-0000-0000-0000-000000000000"))
            {
                return ProcedureType.Умерший_должник;
            }

            // Any other Guid, Guid.Empty included, gives Неизвестно.
            return ProcedureType.Неизвестно;
        }
    }
}
