using GARTARO.MonitoringProcedures.KommersantMessages.Models;
using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.KommersantMessages.DAO
{
  /// <summary>
  /// Data access for the notices list, notice text and dates, and counting outgoing letters.
  /// </summary>
  internal interface IKommersantMessagesDAO
  {
    // получить список процедур
    List<ProcedureInfo> GetContent(KommersantMessagesQuery query);

    // получить количество процедур для пагинации
    int GetProceduresCount(KommersantMessagesQuery query);

    // получить объявление по процедуре
    SubmitionInfo GetSubmitionByManProcId(Guid manProcId);

    // сохранить объявление в БД
    void UpdateSubmition(SubmitionInfo submition);

    // получить количество записей в реестре исх. корреспонденции по процедуре
    int GetMailOutCount(Guid manProcId);
  }
}
