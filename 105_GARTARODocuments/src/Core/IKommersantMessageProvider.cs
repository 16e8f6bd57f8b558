/*
 * Builds a default message text from a managed procedure id and its procedure type id.
 */
using System;

namespace GARTARO.Documents.Core
{
  public interface IKommersantMessageProvider
  {
    string FormulateDefaultMessage(Guid manProcId, Guid procedureTypeId);
  }
}
