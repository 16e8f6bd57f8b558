using System;

namespace OBVEVO.Domain.ControlPerson
{
  /// <summary>Данные об истории контроля</summary>
  public class ControlPersonChangeLogInfo
  {
    /// <summary>Вид контроля (Именительный)</summary>
    public string ControlTypeName { get; set; }

      /// <summary>Вид контроля (Творительный)</summary>
      public string ControlTypeNameTP { get; set; }

      /// <summary>Начало периода контроля</summary>
      public DateTime StartControlDate { get; set; }

    /// <summary>Окончание периода контроля</summary>
    public DateTime? FinishControlDate { get; set; }
  }
}
