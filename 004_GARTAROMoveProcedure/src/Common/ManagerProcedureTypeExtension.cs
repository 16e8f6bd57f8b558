/*
 * Defines the manager procedure kinds with fixed numbers 5 through 11 and maps each to a Guid, a
 * full Russian name and a short abbreviation. All three mappings are plain switches that throw
 * NotSupportedException for any other value, such as a number outside that range cast to the enum.
 */
using System;

namespace GARTARO.MoveProcedure.Common
{
  /// <summary>
  /// A new member needs a case in each of the three switches below, or those methods throw for it.
  /// </summary>
  enum ManagerProcedureType
  {
    NN = 5,
    KPN = 6,
    VUN = 7,
    ODN = 8,
    RD = 9,
    RI = 10,
    UD = 11,
  }

  static class ManagerProcedureTypeExtensions
  {
    /// <summary>
    /// The Guid's first group is the enum number in hexadecimal with every other digit zero, e.g.
    /// RI = 10 gives 0000000A-0000-0000-0000-000000000000.
    /// </summary>
    public static Guid GetGuid(this ManagerProcedureType procType)
    {
      switch (procType)
      {
        case ManagerProcedureType.NN:
          return new Guid("00000005-0000-0000-0000-000000000000");
        case ManagerProcedureType.KPN:
          return new Guid("00000006-0000-0000-0000-000000000000");
        case ManagerProcedureType.VUN:
          return new Guid("00000007-0000-0000-0000-000000000000");
        case ManagerProcedureType.ODN:
          return new Guid("00000008-0000-0000-0000-000000000000");
        case ManagerProcedureType.RD:
          return new Guid("00000009-0000-0000-0000-000000000000");
        case ManagerProcedureType.RI:
          return new Guid("0000000A-0000-0000-0000-000000000000");
        case ManagerProcedureType.UD:
          return new Guid("0000000B-0000-0000-0000-000000000000");
        default:
          throw new NotSupportedException("Данный тип процедуры не поддерживается");
      }
    }

    /// <summary>
    /// Unlike GetGuid, the returned name has no numeric link to the enum value.
    /// </summary>
    public static string GetFullname(this ManagerProcedureType procType)
    {
      switch (procType)
      {
        case ManagerProcedureType.NN:
          return "Наблюдение";
        case ManagerProcedureType.KPN:
          return "Конкурсное производство";
        case ManagerProcedureType.VUN:
          return "Внешнее управление";
        case ManagerProcedureType.ODN:
          return "Отсуствующий должник";
        case ManagerProcedureType.RD:
          return "Реструктуризация долгов";
        case ManagerProcedureType.RI:
          return "Реализация имущества";
        case ManagerProcedureType.UD:
          return "Умерший должник";
        default:
          throw new NotSupportedException("Данный тип процедуры не поддерживается");
      }
    }

    /// <summary>
    /// Short forms are Cyrillic abbreviations, e.g. KPN gives "КП".
    /// </summary>
    public static string GetShortname(this ManagerProcedureType procType)
    {
      switch (procType)
      {
        case ManagerProcedureType.NN:
          return "Н";
        case ManagerProcedureType.KPN:
          return "КП";
        case ManagerProcedureType.VUN:
          return "ВУ";
        case ManagerProcedureType.ODN:
          return "ОД";
        case ManagerProcedureType.RD:
          return "РД";
        case ManagerProcedureType.RI:
          return "РИ";
        case ManagerProcedureType.UD:
          return "УД";
        default:
          throw new NotSupportedException("Данный тип процедуры не поддерживается");
      }
    }
  }
}
