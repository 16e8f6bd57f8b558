/*
 * Supplies the data for a submission message and maps a procedure type id to its system procedure
 * id.
 */
using System;
using GARTARO.Documents.Domain;

namespace GARTARO.Documents.Core
{
  public interface ISubmitionMessageProvider
  {
    SubmitionMessageInfo GetInfoForSubmitionMessage(Guid manProcId);
    Guid GetSystemProcedureId(Guid procedureTypeId);
  }
}
