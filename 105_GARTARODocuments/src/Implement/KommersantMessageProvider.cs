/*
 * Chooses and renders the default message for a procedure. It fetches the message data for the
 * managed procedure, maps the procedure type to a system procedure id, and compares that id with
 * fixed Guids to pick the matching ISubmitionMessageService method. Both collaborators come in
 * through the constructor and are held for the object's lifetime.
 */
using GARTARO.Documents.Core;
using GARTARO.Documents.Domain;
using System;

namespace GARTARO.Documents.Implement
{
  public class KommersantMessageProvider : IKommersantMessageProvider
  {
    private readonly ISubmitionMessageProvider submitionMessageProvider;
    private readonly ISubmitionMessageService submitionMessageService;

    /// <summary>
    /// Only used as comparison keys against the system procedure id.
    /// </summary>
    private Guid PROCEDURE_N = new Guid("00000005-0000-0000-0000-000000000000");
    private Guid PROCEDURE_KP = new Guid("00000006-0000-0000-0000-000000000000");
    private Guid PROCEDURE_VU = new Guid("00000007-0000-0000-0000-000000000000");
    private Guid PROCEDURE_OD = new Guid("00000008-0000-0000-0000-000000000000");
    private Guid PROCEDURE_RD = new Guid("00000009-0000-0000-0000-000000000000");
    private Guid PROCEDURE_RI = new Guid("0000000a-0000-0000-0000-000000000000");
    private Guid PROCEDURE_UD = new Guid("0000000b-0000-0000-0000-000000000000");

    public KommersantMessageProvider(
      ISubmitionMessageProvider submitionMessageProvider,
      ISubmitionMessageService submitionMessageService)
    {
      this.submitionMessageProvider = submitionMessageProvider;
      this.submitionMessageService = submitionMessageService;
    }
    public string FormulateDefaultMessage(Guid manProcId, Guid procedureTypeId)
    {
      // Fetched before dispatch, so it is loaded even when no branch matches.
      var info = submitionMessageProvider.GetInfoForSubmitionMessage(manProcId);

      // The starting value; an unmatched id leaves it as String.Empty.
      var result = String.Empty;

      // Dispatch uses the mapped system id, not the procedureTypeId passed in.
      var systemProcedureId = this.submitionMessageProvider.GetSystemProcedureId(procedureTypeId);
      if (systemProcedureId == PROCEDURE_N) result = this.submitionMessageService.GetMessageForN(info);
      else if (systemProcedureId == PROCEDURE_VU) result = this.submitionMessageService.GetMessageForVU(info);
      else if (systemProcedureId == PROCEDURE_RD) result = this.submitionMessageService.GetMessageForRD(info);
      else if (systemProcedureId == PROCEDURE_RI || systemProcedureId == PROCEDURE_UD) result = this.submitionMessageService.GetMessageForRiUd(info);
      else if (systemProcedureId == PROCEDURE_OD) result = this.submitionMessageService.GetMessageForOd(info);
      else if (systemProcedureId == PROCEDURE_KP) result = this.submitionMessageService.GetMessageForKp(info);


      // Trim removes leading and trailing whitespace. A service method that returns null would
      // make this throw NullReferenceException.
      return result.Trim();
    }
  }
}
