/*
 * Implements the DAO contract for the "MA" connection type by throwing NotSupportedException from
 * every method. With that configuration, each controller call that reaches storage fails before
 * any database access.
 */
using GARTARO.MonitoringProcedures.Seed;
using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.KommersantMessages.DAO
{
  /// <summary>
  /// Nothing is read or stored here, and each exception message names the method that was called.
  /// </summary>
  public class MAKommersantMessagesDAO : IKommersantMessagesDAO
  {
    // получить список процедур
    public List<ProcedureInfo> GetContent(KommersantMessagesQuery query)
    {
      throw new NotSupportedException("Метод GetContent в старой архитектуре не поддержан");
    }

    // получить количество процедур для пагинации
    public int GetProceduresCount(KommersantMessagesQuery query)
    {
      throw new NotSupportedException("Метод GetProceduresCount в старой архитектуре не поддержан");
    }

    // получить объявление по процедуре
    public SubmitionInfo GetSubmitionByManProcId(Guid manProcId)
    {
      throw new NotSupportedException("Метод GetSubmitionByManProcId в старой архитектуре не поддержан");
    }

    // обновить запись в БД
    public void UpdateSubmition(SubmitionInfo submition)
    {
      throw new NotSupportedException("Метод UpdateSubmition в старой архитектуре не поддержан");
    }

    /// <summary>
    /// Mail counting follows the same pattern, so the mail-number prompt fails too under this
    /// connection type.
    /// </summary>
    public int GetMailOutCount(Guid manProcId)
    {
      throw new NotSupportedException("Метод GetMailOutCount в старой архитектуре не поддержан");
    }

  }
}
