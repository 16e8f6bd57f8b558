/*
 * Renders submission message text from one SubmitionMessageInfo. Each method serves one procedure
 * kind, and KommersantMessageProvider picks which one to call from the system procedure id.
 */
using GARTARO.Documents.Domain;

namespace GARTARO.Documents.Core
{
  public interface ISubmitionMessageService
  {
    string GetMessageForN(SubmitionMessageInfo info);

    string GetMessageForKp(SubmitionMessageInfo info);

    string GetMessageForOd(SubmitionMessageInfo info);

    string GetMessageForVU(SubmitionMessageInfo info);

    string GetMessageForRD(SubmitionMessageInfo info);

    string GetMessageForRiUd(SubmitionMessageInfo info);
  }
}
